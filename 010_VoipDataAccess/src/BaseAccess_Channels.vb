' Reads and deletes rows of the CHANNELS table, alone or joined to BOXES and NETWORK, as part of
' the BaseAccess partial class. Each method builds a SQL string, runs it through PerformCommand,
' ExecuteStrQuery or FillDataTable, and copies the rows into dbChannel, dbChannelInfo, dbCodeMap,
' dbCodeInfo or dbCodeItem objects, often through Channels_GetRowValues. Several queries take
' their device filter from DevConds_Build with the table alias "B", and treat an empty result from
' it as nothing to query. Errors are caught, written to Trace, and reported through a Boolean
' return or an empty or default value rather than thrown. List and dictionary outputs are created
' fresh on each call, and several methods clear them again on failure, so callers should check the
' return value before using them.
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.DeviceSupport
Imports Nortavio.Common.Constants

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Database Channels Functions"

    '*** Deletes ALL channel database records ***
    Public Function Channels_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Try
            ' RecsChanged is reset first so it reads False on every failure path; it turns True
            ' only when PerformCommand reports at least one affected row.
            RecsChanged = False

            '**** Delete ALL channel records ****
            Dim SqlCommand As String = "DELETE FROM CHANNELS WHERE (MacNum='" & FixString(MacNum) & "')"
            If (PerformCommand(SqlCommand) > 0) Then RecsChanged = True

            ' True means the delete ran, even if no rows matched; RecsChanged is what tells the
            ' caller whether anything was removed.
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    '**** Deletes channel database record for the specified channel range ****
    Public Function Channels_Delete(ByVal MacNum As String, ByVal MinChannel As Integer,
                                    ByVal MaxChannel As Integer) As Boolean

        Try
            '**** Delete specified channel records ****
            Dim SqlCommand As String = "DELETE FROM CHANNELS WHERE " &
                                       "(MacNum='" & FixString(MacNum) & "') AND " &
                                       "(Channel >= " & MinChannel & ") AND " &
                                       "(Channel <= " & MaxChannel & ")"
            ' The affected-row count is ignored here, so True only means the command ran. Both
            ' bounds are inclusive: MinChannel 1 and MaxChannel 4 remove channels 1 to 4, and
            ' MinChannel greater than MaxChannel matches nothing.
            PerformCommand(SqlCommand)

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    '**** Gets all channel database records for the specified device ****
    Public Function Channels_GetAll(ByVal MacNum As String, ByRef ChannelRecs As List(Of dbChannel)) As Boolean

        Dim Success As Boolean

        Try
            ' Success starts True and turns False only when a row fails Channels_GetRowValues or
            ' an exception is caught; the Finally block then clears the list, so the caller gets
            ' either every row or none.
            Success = True

            ChannelRecs = New List(Of dbChannel)
            Dim SqlCommand = "SELECT * FROM CHANNELS "

            '**** Get channel records ****
            If (MacNum.Length > 0) Then
                ' An empty MacNum returns the channels of every device, ordered by MacNum and then
                ' Channel. A MacNum of Nothing makes .Length throw, which is caught and gives
                ' False.
                SqlCommand &= "WHERE MacNum='" & FixString(MacNum) & "' ORDER BY Channel"
            Else
                SqlCommand &= "ORDER BY MacNum, Channel"
            End If

            Using DataTable As DataTable = FillDataTable("CHANNELS", SqlCommand)
                For Each DataRow As DataRow In DataTable.Rows
                    Dim ChannelRec = New dbChannel
                    If (Channels_GetRowValues(DataRow, ChannelRec)) Then
                        ChannelRecs.Add(ChannelRec)
                    Else
                        ' A bad row does not stop the loop; later rows are still read, but the
                        ' Finally block discards all of them because Success is now False.
                        Success = False
                    End If
                Next
            End Using

            Return Success
        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            If (Success = False) AndAlso (ChannelRecs IsNot Nothing) Then ChannelRecs.Clear()
        End Try

    End Function

    'Gets list of all Server Inputs.  Returns them in the MapRecs list
    Public Function Channels_GetAllServerInputs(ByRef MapRecs As List(Of dbCodeMap)) As Boolean

        ' Success keeps its default of False until every row has been copied, so any early return
        ' or exception leads to the list being cleared.
        Dim Success As Boolean

        Try
            MapRecs = New List(Of dbCodeMap)

            '**** Build device conditions ****
            Const Gateway As DevConditionTypes = DevConditionTypes.ServerInputs
            Dim DevConds = DevConds_Build(New DevConditionParams("B", Gateway))
            ' When DevConds_Build yields no condition, the method returns False and the Finally
            ' block leaves MapRecs empty.
            If (Len(DevConds) <= 0) Then Return Success

            ' Only channels with a non-empty dial code are returned, ordered by dial code and then
            ' description.
            Dim SqlCommand = "SELECT C.MacNum, C.Channel, C.dialcode, C.Description, B.BoxName, B.DevType " &
                "FROM CHANNELS AS C INNER JOIN BOXES AS B ON C.MacNum=B.MacNum " &
                "WHERE (C.dialcode <> '') AND " & DevConds & " ORDER BY C.dialcode, C.Description"

            Using DataTable As DataTable = FillDataTable("CHANNELS", SqlCommand)
                For Each DataRow As DataRow In DataTable.Rows
                    Dim MapRec As New dbCodeMap
                    ' Each channel becomes a Partition-format map entry, and the channel number is
                    ' carried in Index.
                    MapRec.MapFormat = CodeMapFormats.Partition
                    MapRec.MacNum = CStr(DataRow("MacNum"))
                    MapRec.DevType = CInt(DataRow("DevType"))
                    MapRec.Index = CInt(DataRow("Channel"))
                    MapRec.DialCode = CStr(DataRow("dialcode"))
                    MapRec.Description = CStr(DataRow("Description"))
                    MapRec.BoxName = CStr(DataRow("BoxName"))
                    MapRecs.Add(MapRec)
                Next
                ' A conversion failure on any row, such as a DBNull passed to CStr, jumps to Catch
                ' before this line, so Success stays False and the list is cleared.
                Success = True
            End Using

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return Success
        Finally
            If (Success = False) Then MapRecs.Clear()
        End Try

    End Function

    '**** Get all channel database records whose scan status is "complete" ****
    Public Function Channels_GetAllWithMode(ByRef ChannelRecs As List(Of dbChannel)) As Boolean

        Dim Success As Boolean

        Try
            Success = True

            ChannelRecs = New List(Of dbChannel)

            '**** Build device conditions ****
            Dim DevConds = DevConds_Build(New DevConditionParams("B", DevConditionTypes.OneWayFlag))
            ' An empty device condition is treated as a failure, not as "no filter", so the method
            ' returns False with an empty list.
            If (DevConds.Length = 0) Then
                Success = False
                Return False
            End If

            '**** Get channel records for devices with completed scan status ****
            Dim SqlCommand = "SELECT C.*, B.BoxName FROM CHANNELS AS C INNER JOIN BOXES AS B ON " &
                "C.MacNum=B.MacNum WHERE " & DevConds & " AND (B.ScanState=" & ScanStates.StateLoaded & ") " &
                "ORDER BY B.BoxName, C.MacNum, C.Channel"
            ' Only channels of devices whose ScanState equals StateLoaded and that match the
            ' OneWayFlag condition are read, with BoxName added to the channel columns and the
            ' rows ordered by box name.
            Using DataTable As DataTable = FillDataTable("CHANNELS", SqlCommand)
                For Each DataRow As DataRow In DataTable.Rows
                    Dim ChannelRec = New dbChannel
                    If Channels_GetRowValues(DataRow, ChannelRec) Then
                        ChannelRecs.Add(ChannelRec)
                    Else
                        Success = False
                    End If
                Next
            End Using

            Return Success
        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            If (Success = False) AndAlso (ChannelRecs IsNot Nothing) Then ChannelRecs.Clear()
        End Try


    End Function

    ' Returns unique dial code enties and their respective descriptions for an "auto-push" command to panic buttons and scanners
    Public Function Channels_GetAutoDestItems(ByRef CodeRecs As List(Of dbCodeInfo)) As Boolean

        Dim SqlCommand As String
        Dim Success As Boolean, CodeRec As dbCodeInfo, DevConds As String

        Try
            ' Success stays False when no device condition exists, so that case returns False with
            ' an empty list.
            Success = False
            CodeRecs = New List(Of dbCodeInfo)

            '**** Build device conditions ****
            DevConds = DevConds_Build(New DevConditionParams("B", DevConditionTypes.AutoDestItem))

            If (DevConds.Length > 0) Then

                '**** Add records to array ****
                SqlCommand = "SELECT DISTINCT C.DialCode, C.Description FROM CHANNELS AS C " &
                    "INNER JOIN BOXES AS B ON B.MacNum=C.MacNum " &
                    "WHERE (C.DialCode <> '') AND " & DevConds & " ORDER BY C.DialCode"
                Using DataTable As DataTable = FillDataTable("CHANNELS", SqlCommand)

                    '**** Add records to array ****
                    For Each DataRow As DataRow In DataTable.Rows
                        CodeRec = New dbCodeInfo
                        CodeRec.DialCode = CStr(DataRow.Item("DialCode"))
                        CodeRec.Description = CStr(DataRow.Item("Description"))
                        CodeRecs.Add(CodeRec)
                    Next

                    ' Success is set only after the loop ends, so a row that fails conversion
                    ' leaves it False.
                    Success = True
                End Using
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ' There is no Finally block here, so after an exception CodeRecs can still hold the
            ' entries added before the failure; only the False return marks them as incomplete.
            Return Success
        End Try

    End Function

    ' Returns all check classed by the dialcode in conflict and it's corresponding properties.
    ' Pop par records and external device entries are ignored as they do not hold users/permissions, router entries are
    ' also ignored as they are linked to the dialcodes in the corresponding server
    Private Function Channels_GetCodeConflicts(ByRef Conflicts As List(Of dbCodeItem), ByVal CodeItem As dbCodeItem,
                                               ByVal DevTypes As Dictionary(Of Integer, dbDevType),
                                               ByVal FailRecs As Dictionary(Of String, dbFailover)) As Boolean

        Dim SqlCmd As String, IPCMac As String
        Dim DuplicateChan As Integer, DuplicateType As Integer, DuplicateCode As String
        Dim IPCIP As String, ChangeIP As Boolean, CheckRec As dbCodeItem

        Try
            ' The output list is replaced on every call, so conflicts from an earlier call never
            ' carry over.
            Conflicts = New List(Of dbCodeItem)
            Conflicts.Clear()

            ' NETWORK is joined with LEFT OUTER JOIN so channels of devices with no NETWORK row
            ' are still returned; for them EditDHCP is DBNull, which the IP check below relies on.
            SqlCmd = "SELECT C.MacNum, C.Channel, C.DialCode, B.IPAddress, B.DevType, " &
                     "N.EditDHCP, N.EditIP FROM (CHANNELS AS C " &
                     "INNER JOIN BOXES AS B ON C.MacNum=B.MacNum) " &
                     "LEFT OUTER JOIN NETWORK AS N ON B.MacNum=N.MacNum "

            ' The match rule depends on the code type. A ChannelCode conflicts with an equal code
            ' on any other channel: an item on channel 3 of a device with code 200 matches code
            ' 200 on channel 4 of that device or on any channel of another device, but not itself.
            ' A TranslateCode conflicts with every code that starts with its prefix, so prefix 20
            ' hits 200 and 2015, or with any row that meets the condition from
            ' DialCodes_GetCodeCondition. Other types use an exact match and do not exclude the
            ' item's own channel.
            Select Case CodeItem.CodeType
                Case CodeTypes.ChannelCode
                    '** For devices, the codes are compared for an exact match **
                    SqlCmd &= "WHERE (C.DialCode='" & FixString(CodeItem.DialCode) & "') AND " &
                                      "((C.MacNum <> '" & FixString(CodeItem.MacNum) & "') OR " &
                                       "(C.Channel <> " & CodeItem.ItemIndex & "))"
                Case CodeTypes.TranslateCode
                    '** For a translation code, conflict occurs if the prefix is the start of the dial code ***
                    SqlCmd &= "WHERE (C.DialCode LIKE '" & FixString(CodeItem.DialCode) & "%') OR " &
                                      DialCodes_GetCodeCondition("C.DialCode", CodeItem.DialCode)
                Case Else
                    SqlCmd &= "WHERE (C.DialCode='" & FixString(CodeItem.DialCode) & "')"
            End Select

            Using DataTable As DataTable = FillDataTable("CHANNELS", SqlCmd)
                For Each DataRow As DataRow In DataTable.Rows

                    'This is set to false if an IP camera mounted under a recorder and conditions are met
                    ChangeIP = True

                    IPCMac = CStr(DataRow("MacNum"))
                    DuplicateChan = CInt(DataRow("Channel"))
                    DuplicateType = CInt(DataRow("DevType"))
                    DuplicateCode = CStr(DataRow("DialCode"))
                    IPCIP = CStr(DataRow("IPAddress"))

                    'The info from the database will only override the ip address if there is dhcp data on the box
                    If Not (IsDBNull(DataRow("EditDHCP"))) AndAlso (CBool(DataRow("EditDHCP")) = False) Then
                        IPCIP = CStr(DataRow("EditIP"))

                        If (FailRecs IsNot Nothing) AndAlso FailRecs.ContainsKey(IPCMac) Then IPCIP = FailRecs.Item(IPCMac).VirtualIP
                    End If

                    ' An address that IsDefinedAddress rejects becomes empty, so it can never take
                    ' part in the static-cache match below.
                    If Not IsDefinedAddress(IPCIP) Then IPCIP = String.Empty

                    ' For a StaticCacheCode, a row at the item's own IP address and channel index
                    ' is not counted as a conflict when its device type equals the item's type, or
                    ' when its parent type from DevTypes_FindParentType does.
                    If (CodeItem.CodeType = CodeTypes.StaticCacheCode) AndAlso (Not String.IsNullOrWhiteSpace(IPCIP)) AndAlso ((IPCIP = CodeItem.IPAddr) And (DuplicateChan = CodeItem.ItemIndex)) Then
                        If (DuplicateType = CodeItem.DevType) Then
                            ChangeIP = False
                        ElseIf (DevTypes_FindParentType(DuplicateType, DevTypes, True, True) = CodeItem.DevType) Then
                            ChangeIP = False
                        End If
                    End If

                    '**** Now record the duplicate record ****
                    If (ChangeIP) Then
                        ' Every conflict is recorded as a ChannelCode whatever the type of the
                        ' item being checked, with CurrentCode equal to the dial code found.
                        CheckRec = New dbCodeItem
                        CheckRec.DialCode = DuplicateCode
                        CheckRec.CodeType = CodeTypes.ChannelCode
                        CheckRec.CurrentCode = DuplicateCode
                        CheckRec.MacNum = IPCMac
                        CheckRec.ItemIndex = DuplicateChan
                        CheckRec.DevType = DuplicateType
                        CheckRec.IPAddr = IPCIP
                        Conflicts.Add(CheckRec)
                    End If
                Next
            End Using

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ' After an exception, Conflicts can still hold the entries found before the failure;
            ' only the False return shows that the list is incomplete.
            Return False
        End Try

    End Function


    '**** Gets the description of the channel database record with specified MacNum and channel ****
    Public Function Channels_GetDesc(ByVal MacNum As String, ByVal Channel As Integer) As String

        Dim SqlCommand As String
        Dim Description As String = ""

        Try
            SqlCommand = "SELECT Description FROM CHANNELS " &
                         "WHERE (MacNum='" & FixString(MacNum) & "') AND (Channel=" & Channel & ")"

            ' Any exception leaves Description as the empty string it started with, so callers
            ' cannot tell an error apart from a blank description.
            Description = ExecuteStrQuery(SqlCommand)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return Description

    End Function

    '**** Gets all channel descriptions for the specified device ****
    Public Function Channels_GetDescs(ByVal MacNum As String, ByRef ChannelDescs As Dictionary(Of Integer, String)) As Boolean

        Dim SqlCommand As String
        Dim Success As Boolean = True
        Dim ChanNum As Integer
        Dim ChanDesc As String

        Try
            ChannelDescs = New Dictionary(Of Integer, String)

            '**** Get channel records ****
            SqlCommand = "SELECT * FROM CHANNELS " &
                         "WHERE (MacNum='" & FixString(MacNum) & "') AND (Description <> '')"

            Using DataTable As DataTable = FillDataTable("CHANNELS", SqlCommand)
                For Each DataRow As DataRow In DataTable.Rows
                    ChanNum = CInt(DataRow("Channel"))
                    ChanDesc = CStr(DataRow("Description"))
                    ' Dictionary.Add throws if two rows share a channel number; the exception is
                    ' caught, and the method returns False with the entries added so far.
                    ChannelDescs.Add(ChanNum, ChanDesc)
                Next
            End Using

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    '**** Gets the dial code of the channel database record with specified MacNum and channel ****
    Public Function Channels_GetDialCode(ByVal MacNum As String, ByVal Channel As Integer) As String

        Dim SqlCommand As String
        Dim DialCode As String = ""

        Try
            SqlCommand = "SELECT DialCode FROM CHANNELS " &
                         "WHERE (MacNum='" & FixString(MacNum) & "') AND (Channel=" & Channel & ")"
            ' As with Channels_GetDesc, an exception leaves DialCode as an empty string.
            DialCode = ExecuteStrQuery(SqlCommand)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return DialCode

    End Function

    '**** Gets the channel database record with matching dial code ****
    Public Function Channels_GetForCode(ByVal DialCode As String) As dbChannel

        Dim SqlCommand As String
        Dim Success As Boolean
        Dim ChannelRec As dbChannel = Nothing

        Try
            ' A blank or Nothing dial code returns Nothing without querying the database.
            If Not String.IsNullOrWhiteSpace(DialCode) Then
                SqlCommand = "SELECT * FROM CHANNELS" &
                             " WHERE (dialcode='" & FixString(DialCode) & "')"

                Using DataTbl As DataTable = FillDataTable("CHANNELS", SqlCommand)
                    ' Exactly one row is required: a code that no channel uses, or that several
                    ' channels share, both return Nothing.
                    If (DataTbl.Rows.Count = 1) Then
                        Dim DataRow = DataTbl.Rows(0)
                        ChannelRec = New dbChannel
                        If (Channels_GetRowValues(DataRow, ChannelRec)) Then
                            Success = True
                        End If
                    End If
                End Using
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' Any failure, including a row that Channels_GetRowValues rejects, resets the result
            ' to Nothing, so a partly filled record is never returned.
            If (Success = False) Then ChannelRec = Nothing
        End Try

        Return ChannelRec

    End Function

    ' Returns all channel records whose device is set as a group (devtype=Auto setting)
    Public Function Channels_GetForGroupMems(ByRef ChannelRecs As List(Of dbChannelInfo)) As Boolean

        Dim Success As Boolean, ChannelRec As dbChannelInfo

        Try
            ChannelRecs = New List(Of dbChannelInfo)

            Dim DevConds = DevConds_Build(New DevConditionParams("B", DevConditionTypes.GroupMembers))
            ' With no group-member condition there is nothing to query; the method returns False
            ' and the Finally block leaves the list empty.
            If DevConds.Length <= 0 Then Return False

            Dim SqlCmd = "SELECT B.BoxName, B.DevType, B.SoftwareMajor, B.SoftwareMinor, B.SoftwareBuild, " &
                           "B.Channels AS NumChannels, C.MacNum, C.Channel, C.dialcode, C.Description, C.cidname, " &
                           "C.cidnumber FROM CHANNELS AS C INNER JOIN BOXES AS B ON C.MacNum=B.MacNum " &
                           "WHERE " & DevConds & " AND (B.ScanState=" & ScanStates.StateLoaded & ") " &
                           "ORDER BY B.BoxName, C.MacNum, C.Channel"

            Using DataTable As DataTable = FillDataTable("CHANNELS", SqlCmd)
                For Each DataRow As DataRow In DataTable.Rows
                    ChannelRec = New dbChannelInfo
                    ChannelRec.MacNum = CStr(DataRow("MacNum"))
                    ChannelRec.BoxName = CStr(DataRow("BoxName"))
                    ChannelRec.DevType = CInt(DataRow("DevType"))
                    ChannelRec.NumChannels = CInt(DataRow("NumChannels"))
                    ChannelRec.SoftwareMajor = CInt(DataRow("SoftwareMajor"))
                    ChannelRec.SoftwareMinor = CInt(DataRow("SoftwareMinor"))
                    ChannelRec.SoftwareBuild = CInt(DataRow("SoftwareBuild"))
                    ChannelRec.Channel = CInt(DataRow("Channel"))
                    ' The dial code is read with ToString so a DBNull becomes an empty string,
                    ' while the other text columns use CStr, which throws on DBNull and fails the
                    ' whole call.
                    ChannelRec.DialCode = DataRow("dialcode").ToString()
                    ChannelRec.Description = CStr(DataRow("Description"))
                    ChannelRec.CIDName = CStr(DataRow("cidname"))
                    ChannelRec.CIDNumber = CStr(DataRow("cidnumber"))
                    ChannelRec.StaticIP = "0.0.0.0"

                    ChannelRecs.Add(ChannelRec)
                Next
                Success = True
            End Using

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return Success
        Finally
            If (Success = False) Then ChannelRecs.Clear()
        End Try

    End Function

    '**** Get all channel info ****
    Public Function Channels_GetInfo(ByRef ChannelRecs As List(Of dbChannelInfo)) As Boolean

        Dim SqlCmd As String, DataRow As DataRow
        Dim Count As Integer, IpAddress As String, EditDHCP As Boolean
        Dim Success As Boolean, DataItem As dbChannelInfo

        Try
            ChannelRecs = New List(Of dbChannelInfo)

            '**** Get channel records ****
            SqlCmd = "SELECT B.BoxName, B.DevType, B.SoftwareMajor, B.SoftwareMinor, B.SoftwareBuild, " &
                      "B.Channels AS NumChannels, C.MacNum, C.Channel, C.dialcode, C.Description, C.cidname, C.cidnumber, " &
                      "N.EditDHCP, N.EditIP FROM (CHANNELS AS C INNER JOIN BOXES AS B ON C.MacNum=B.MacNum) " &
                      "INNER JOIN NETWORK AS N ON B.MacNum=N.MacNum WHERE " &
                      "(B.ScanState=" & ScanStates.StateLoaded & ") ORDER BY B.BoxName, C.MacNum, C.Channel"
            Using DataTable As DataTable = FillDataTable("CHANNELS", SqlCmd)
                Count = DataTable.Rows.Count
                ' No rows counts as success, and the method returns True with an empty list.
                If (Count = 0) Then
                    ChannelRecs.Clear()
                    Success = True
                Else
                    For Index As Integer = 0 To (Count - 1) Step 1
                        DataRow = DataTable.Rows(Index)
                        DataItem = New dbChannelInfo
                        DataItem.MacNum = CStr(DataRow.Item("MacNum"))
                        DataItem.BoxName = CStr(DataRow.Item("BoxName"))
                        DataItem.DevType = CInt(DataRow.Item("DevType"))
                        DataItem.NumChannels = CInt(DataRow.Item("NumChannels"))
                        DataItem.SoftwareMajor = CInt(DataRow.Item("SoftwareMajor"))
                        DataItem.SoftwareMinor = CInt(DataRow.Item("SoftwareMinor"))
                        DataItem.SoftwareBuild = CInt(DataRow.Item("SoftwareBuild"))
                        DataItem.Channel = CInt(DataRow.Item("Channel"))
                        DataItem.DialCode = DataRow.Item("dialcode").ToString()
                        DataItem.Description = CStr(DataRow.Item("Description"))
                        DataItem.CIDName = CStr(DataRow.Item("cidname"))
                        DataItem.CIDNumber = CStr(DataRow.Item("cidnumber"))
                        DataItem.StaticIP = "0.0.0.0"

                        EditDHCP = CBool(DataRow.Item("EditDHCP"))
                        IpAddress = CStr(DataRow.Item("EditIP"))
                        If (EditDHCP = False) AndAlso IsDefinedAddress(IpAddress) Then
                            DataItem.StaticIP = IpAddress
                        End If

                        ChannelRecs.Add(DataItem)
                    Next
                    Success = True
                End If
            End Using
            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return Success
        Finally
            ' Success is False only when an exception is caught, and in that case any partly built
            ' list is discarded.
            If (Success = False) Then ChannelRecs.Clear()
        End Try

    End Function

    '**** Gets channel database record with specified MacNum and channel number ****
    Public Function Channels_GetItem(ByRef ChannelRec As dbChannel, ByVal MacNum As String,
                                     ByVal Channel As Integer) As Boolean

        Dim SqlCommand As String
        ' Success defaults to False, so a missing row or a row that cannot be read returns False.
        Dim Success As Boolean

        Try
            '**** Get channel records ****
            SqlCommand = "SELECT * FROM CHANNELS " &
                         "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                              "(Channel=" & Channel & ")"

            Using DataTable As DataTable = FillDataTable("CHANNELS", SqlCommand)
                ' If several rows match, only the first is used. When none match, ChannelRec is
                ' not assigned, so the caller's variable keeps whatever it held before the call.
                If (DataTable.Rows.Count > 0) Then
                    Dim DataRow As DataRow = DataTable.Rows(0)
                    ChannelRec = New dbChannel
                    If (Channels_GetRowValues(DataRow, ChannelRec)) Then Success = True
                End If
            End Using

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return Success
        End Try

    End Function

    '**** Gets all loaded channel numbers for the specified device ****
    Public Function Channels_GetLoadedNums(ByVal MacNum As String, ByRef ChannelNums As HashSet(Of Integer)) As Boolean

        Dim SqlCommand As String
        Dim ChanNum As Integer

        Try
            ' A HashSet is used, so repeated channel numbers appear once. "Loaded" here means that
            ' a CHANNELS row exists; ScanState is not checked.
            ChannelNums = New HashSet(Of Integer)

            '**** Get channel records ****
            SqlCommand = "SELECT Channel FROM CHANNELS " &
                         "WHERE (MacNum='" & FixString(MacNum) & "') ORDER BY Channel"

            Using DataTable As DataTable = FillDataTable("CHANNELS", SqlCommand)
                If (DataTable.Rows.Count > 0) Then
                    For Each DataRow As DataRow In DataTable.Rows
                        ChanNum = CInt(DataRow("Channel"))
                        ChannelNums.Add(ChanNum)
                    Next
                End If
            End Using

            ' An unknown MacNum still returns True, with an empty set.
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

#End Region

End Class
