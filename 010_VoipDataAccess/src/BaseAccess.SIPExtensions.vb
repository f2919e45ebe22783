' Reads and writes two device tables keyed by MAC number: SIPCONTROL, with one control record per
' channel, and SIPEXTENSIONS, with one row per channel and extension number. Lookups and deletes
' build SQL text with values passed through FixString, then go through FillDataTable,
' ExecuteStrQuery or PerformCommand. Single-row edits load the target row through a data adapter,
' change it in memory, let a command builder generate the INSERT or UPDATE, and hand both to
' PerformUpdate. SIPExtensions_Copy uses the DEVINFO capability entries of the destination device
' type to decide which fields it applies. Every method catches exceptions, writes them to Trace
' and returns a False, empty or zero result instead of throwing.
Imports System.Data.Common
Imports Nortavio.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "SIPCONTROL Table Access"
    ''' <summary>
    ''' Fills Rec from the SIPCONTROL row matching MacNum and Channel and returns True. If no row
    ''' matches, control reaches End Function without a Return, so VB returns the default False and
    ''' Rec still holds what the caller passed in.
    ''' </summary>
    Public Function SIPControl_GetItem(ByRef Rec As dbSIPControl, MacNum As String, Channel As Integer) As Boolean
        ' Keeps the caller's reference so the catch block can put it back if the row turns out to
        ' be unreadable part way through the copy.
        Dim OrigRec As dbSIPControl = Rec
        Try
            Dim SqlCmd As String
            Dim Tbl As DataTable
            Dim Row As DataRow

            ' Only the first row is used if several rows share the same MacNum and Channel.
            SqlCmd = "SELECT * FROM SIPCONTROL WHERE (MacNum='" & FixString(MacNum) & "') AND (Channel=" & Channel & ")"
            Tbl = FillDataTable("SIPCONTROL", SqlCmd)
            Using Tbl
                If Tbl.Rows.Count > 0 Then
                    Row = Tbl.Rows(0)
                    ' A new object is assigned rather than filling the caller's instance, so the
                    ' caller's original record is never partly overwritten.
                    Rec = New dbSIPControl
                    Rec.MacNum = CStr(Row("MacNum"))
                    Rec.Channel = CInt(Row("Channel"))
                    Rec.PassCode = CStr(Row("PassCode"))
                    Rec.StartKey = CStr(Row("StartKey"))
                    Rec.RelayKey = CStr(Row("RelayKey"))
                    Rec.RelayActivate = CStr(Row("RelayActivate"))
                    Rec.RelayDeactivate = CStr(Row("RelayDeactivate"))
                    Rec.SwitchKey = CStr(Row("SwitchKey"))
                    Rec.SwitchActivate = CStr(Row("SwitchActivate"))
                    Rec.SwitchDeactivate = CStr(Row("SwitchDeactivate"))
                    ' CInt and CStr throw on a DBNull column. Any such failure jumps to the catch
                    ' block, which restores the original reference.
                    Rec.FirstKeyTimeout = CInt(Row("FirstKeyTimeout"))
                    Rec.InterKeyTimeout = CInt(Row("InterKeyTimeout"))
                    Return True
                End If
            End Using

        Catch ex As Exception
            ' Undoes the assignment made before the failure so the caller does not receive a
            ' half-filled record. The function then returns False.
            Rec = OrigRec
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Collects the distinct channel numbers that have a SIPCONTROL row for the device. Returns
    ''' True even when there are none, and False only when an exception is thrown.
    ''' </summary>
    Public Function SIPControl_GetLoadedNums(MacNum As String, ByRef ChannelNums As HashSet(Of Integer)) As Boolean
        Try
            Dim SqlCmd As String
            Dim Tbl As DataTable
            Dim ChnlNum As Integer
            Dim Row As DataRow


            ' The set is replaced before the query runs. After a failure the caller therefore
            ' holds an empty or partly filled set, never its previous contents.
            ChannelNums = New HashSet(Of Integer)
            SqlCmd = "SELECT Channel FROM SIPCONTROL WHERE (MacNum='" & FixString(MacNum) & "') ORDER BY Channel"
            Tbl = FillDataTable("SIPCONTROL", SqlCmd)
            Using Tbl
                If Tbl.Rows.Count > 0 Then
                    For Each Row In Tbl.Rows
                        ChnlNum = CInt(Row("Channel"))
                        ' HashSet.Add ignores a channel that is already present, so duplicate rows
                        ' give one entry.
                        ChannelNums.Add(ChnlNum)
                    Next
                End If
            End Using
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the StartKey of one channel, or an empty string if the query throws. The result for
    ''' a missing row depends on ExecuteStrQuery.
    ''' </summary>
    Public Function SIPControl_GetStartKey(MacNum As String, Channel As Integer) As String
        Dim RetStartkey As String = ""
        Try
            Dim SqlCmd As String

            SqlCmd = "SELECT StartKey FROM SIPCONTROL WHERE (MacNum='" & FixString(MacNum) & "') AND (Channel=" & Channel & ")"
            RetStartkey = ExecuteStrQuery(SqlCmd)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return RetStartkey
    End Function


    ''' <summary>
    ''' Changes StartKey on an existing SIPCONTROL row only. It never inserts a row, so it returns
    ''' True only when at least one row was updated. With zero rows affected, or after an exception,
    ''' the function ends without a Return and yields False.
    ''' </summary>
    Public Function SIPControl_SetStartKey(MacNum As String, Channel As Integer, StartKey As String) As Boolean
        Try
            Dim SqlCmd As String
            Dim Param As DbParameter
            Dim iRet As Integer

            ' The ? placeholders are positional, so the three parameters must be added in exactly
            ' the order StartKey, MacNum, Channel. The names given to GetDbParameter do not bind
            ' them.
            SqlCmd = "UPDATE SIPCONTROL SET StartKey=? WHERE (MacNum=?) AND (Channel=?)"
            Using Cmd = GetDbCommand(SqlCmd)
                Cmd.Parameters.Clear()
                Param = GetDbParameter("@StartKey", CObj(StartKey)) : Cmd.Parameters.Add(Param)
                Param = GetDbParameter("@MacNum", CObj(MacNum)) : Cmd.Parameters.Add(Param)
                Param = GetDbParameter("@Channel", CObj(Channel)) : Cmd.Parameters.Add(Param)
                iRet = PerformCommand(Cmd)
                If iRet > 0 Then
                    Return True
                End If
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function


#End Region

#Region "SIPEXTENSIONS Table Access"
    ''' <summary>
    ''' Writes one SIPEXTENSIONS row identified by MacNum, Channel and ExtensionNum. It updates the
    ''' row if present, otherwise inserts it, unless MustExist is True. Returns True only after
    ''' PerformUpdate completes without an exception. With MustExist = True and no matching row it
    ''' writes nothing and returns False.
    ''' </summary>
    Public Function SIPExtensions_AddEdit(ExtRec As dbSIPExtension, MustExist As Boolean) As Boolean
        Dim bRet As Boolean
        Try
            Dim SqlCmd As String
            Dim Tbl As DataTable
            Dim Row As DataRow
            Dim DA As DbDataAdapter
            Dim bOkay As Boolean
            Dim iCount As Integer
            Dim bAdding As Boolean

            ' always set return false
            bRet = False
            ' build the SQL command to find and return a database row back
            SqlCmd = "SELECT * FROM SIPEXTENSIONS WHERE (MacNum='" & FixString(ExtRec.MacNum) & "') AND (Channel=" & ExtRec.Channel & ") AND (ExtensionNum=" & ExtRec.ExtensionNum & ")"
            ' The table and adapter are disposed by the nested Using blocks, including on the
            ' paths that return False.
            Tbl = New DataTable("SIPEXTENSIONS")
            Using Tbl
                DA = GetDbDataAdapter(SqlCmd)
                Using DA
                    ' FillSchema loads the source column definitions before any data, so NewRow
                    ' below yields a row with every SIPEXTENSIONS column even when the SELECT
                    ' matched nothing.
                    DA.FillSchema(Tbl, SchemaType.Source)
                    DA.Fill(Tbl)
                    bOkay = True
                    ' At most one row is expected for the three key values. Only Rows(0) is
                    ' edited.
                    iCount = Tbl.Rows.Count
                    ' if you are not allowed to create a new row then exit here
                    If iCount = 0 And MustExist = True Then bOkay = False
                    ' if not okay to run then exit here
                    If bOkay Then
                        ' bOkay is True here either because a row exists or because MustExist is
                        ' False, which permits an insert.
                        If iCount > 0 Then
                            ' update existing row
                            Row = Tbl.Rows(0)
                        Else
                            ' insert new row
                            bAdding = True
                            ' Only a new row gets the key columns. An existing row keeps the key
                            ' it was found by, so every column set after this point is a non-key
                            ' field.
                            Row = Tbl.NewRow
                            Row("MacNum") = ExtRec.MacNum
                            Row("Channel") = ExtRec.Channel
                            Row("ExtensionNum") = ExtRec.ExtensionNum
                        End If
                        ' now update all items with data from the extension record
                        Row("ExtensionID") = ExtRec.ExtensionID
                        Row("StorePlay") = ExtRec.StorePlay
                        Row("PlayCount") = ExtRec.PlayCount
                        Row("AnnounceAll") = ExtRec.AnnounceAll
                        Row("OverrideAll") = ExtRec.OverrideAll
                        Row("NightRing") = ExtRec.NightRing
                        Row("NightRingGroup") = ExtRec.NightRingGroup
                        Row("NightRingTone") = ExtRec.NightRingTone
                        Row("NightRingOffset") = ExtRec.NightRingOffset
                        Row("PreAnnounce") = ExtRec.PreAnnounce
                        Row("Description") = ExtRec.Description
                        Row("IdleTimeout") = ExtRec.IdleTimeout
                        Row("CallTimer") = ExtRec.CallTimer
                        Row("FwdBusy") = ExtRec.FwdBusy
                        Row("AskGroup") = ExtRec.AskGroup
                        Row("MaxCalls") = ExtRec.MaxCalls
                        Row("CallPriority") = ExtRec.CallPriority

                        ' A NewRow is detached until it is added. Without this Add, the adapter
                        ' update would find no pending insert.
                        If bAdding Then Tbl.Rows.Add(Row)
                        ' The builder derives the statement from the adapter's SELECT, and only
                        ' the one needed for this row's state is assigned: INSERT for an added
                        ' row, UPDATE for a modified one.
                        Using CB = GetDbCommandBuilder(DA)
                            If bAdding Then
                                DA.InsertCommand = CB.GetInsertCommand
                            Else
                                DA.UpdateCommand = CB.GetUpdateCommand
                            End If
                            PerformUpdate(DA, Tbl)
                            ' bRet becomes True only if PerformUpdate returns without throwing. An
                            ' exception there returns the still-False bRet from the catch block.
                            bRet = True
                        End Using
                    End If
                End Using
            End Using
            ' and return value
            Return bRet

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return bRet
        End Try

    End Function

    ''' <summary>
    ''' Adds the specific records to the db using a Insert command
    ''' </summary>
    ''' <param name="ExtRecs">The device extension device records to add</param>
    Public Function SIPExtensions_Add(ExtRecs As List(Of dbSIPExtension)) As Boolean
        ' Inserts every record in ExtRecs with one reused command, clearing and rebuilding its
        ' parameters for each record. There is no existence check, so a record whose key is
        ' already in the table reaches the database as a plain INSERT.
        Try
            Dim SqlCmd As String
            Dim Param As DbParameter
            Dim iRet As Integer
            Dim bRet As Boolean

            ' A Nothing or empty list skips the loop and still returns True.
            bRet = True
            ' if we have no extensions then their is nothing to add...return true
            If ExtRecs IsNot Nothing AndAlso ExtRecs.Count > 0 Then
                ' The 20 columns listed here and the 20 Parameters.Add calls below must stay in
                ' the same order, because the ? placeholders bind by position.
                SqlCmd = "INSERT INTO SIPEXTENSIONS ([MacNum], [Channel], [ExtensionNum], [ExtensionID], [StorePlay], [PlayCount], " &
                                "[AnnounceAll], [OverrideAll], [NightRing], [NightRingGroup], [NightRingTone], [NightRingOffset], " &
                                "[PreAnnounce], [Description], [IdleTimeout], [CallTimer], [FwdBusy], [AskGroup], [MaxCalls], [CallPriority]) " &
                                "VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                'now cycle thru all the device records in SIPExtensions and insert a new record into the device
                Using Cmd = GetDbCommand(SqlCmd)
                    For Each Rec In ExtRecs
                        ' Clearing first is needed because the same command object is reused for
                        ' each record. Otherwise each pass would append 20 more parameters.
                        Cmd.Parameters.Clear()
                        Param = GetDbParameter("@MacNum", CObj(Rec.MacNum)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@Channel", CObj(Rec.Channel)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@ExtensionNum", CObj(Rec.ExtensionNum)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@ExtensionID", CObj(Rec.ExtensionID)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@StorePlay", CObj(Rec.StorePlay)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@PlayCount", CObj(Rec.PlayCount)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@AnnounceAll", CObj(Rec.AnnounceAll)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@OverrideAll", CObj(Rec.OverrideAll)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@NightRing", CObj(Rec.NightRing)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@NightRingGroup", CObj(Rec.NightRingGroup)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@NightRingTone", CObj(Rec.NightRingTone)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@NightRingOffset", CObj(Rec.NightRingOffset)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@PreAnnounce", CObj(Rec.PreAnnounce)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@Description", CObj(Rec.Description)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@IdleTimeout", CObj(Rec.IdleTimeout)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@CallTimer", CObj(Rec.CallTimer)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@FwdBusy", CObj(Rec.FwdBusy)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@AskGroup", CObj(Rec.AskGroup)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@MaxCalls", CObj(Rec.MaxCalls)) : Cmd.Parameters.Add(Param)
                        Param = GetDbParameter("@CallPriority", CObj(Rec.CallPriority)) : Cmd.Parameters.Add(Param)
                        iRet = PerformCommand(Cmd)
                        ' A record that does not affect exactly one row marks the result False,
                        ' but the loop keeps inserting the rest. An exception instead stops the
                        ' loop and returns False, and records inserted before it are left in
                        ' place.
                        If iRet <> 1 Then bRet = False
                    Next
                End Using
            End If
            Return bRet

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reports whether a non-trunk channel falls inside the range claimed by an earlier channel
    ''' whose first extension allows more than one call. VB converts True to -1 and False to 0, so
    ''' the result is -1 when the channel is covered, and 0 when it is not, when Channel is the
    ''' trunk channel, or after an exception.
    ''' </summary>
    Public Function SIPExtensions_MaxCallLimits(MacNum As String, Channel As Integer) As Integer
        Dim ExtChnl As Integer, MaxCalls As Integer
        Dim NextChnl As Integer = 0
        Dim Found As Boolean = False

        Try
            'LAN trunk: max calls limited to # of extensions. Extra ext's could bump a trunk call. 
            '  so, if first extension has maxcalls >1, cannot add another trunk
            If Channel <> DeviceConstants.SIP_TRUNK_CHANNEL Then
                ' Only first-extension rows on lower channels with MaxCalls above 1 are read.
                ' Ordering by Channel lets the loop move ranges forward one at a time.
                Dim SqlCmd = "SELECT * FROM SIPEXTENSIONS WHERE (MacNum='" & FixString(MacNum) & "') AND (ExtensionNum=" & DeviceConstants.FIRST_SIP_EXT & ")" &
                    " AND (Channel < " & Channel & ") AND (MaxCalls > 1) ORDER BY Channel"
                Using Tbl As DataTable = FillDataTable("SIPEXTENSIONS", SqlCmd)
                    If Tbl.Rows.Count > 0 Then
                        For Each DR As DataRow In Tbl.Rows
                            ExtChnl = CInt(DR.Item("Channel"))
                            MaxCalls = CInt(DR.Item("MaxCalls"))
                            If MaxCalls > 1 Then
                                ' A row whose channel still lies inside the previous range is
                                ' skipped. Example: for Channel 5 with rows (1,3), (3,4), (4,2):
                                ' channel 1 claims channels up to 3 (NextChnl 4), and 5 is
                                ' outside. Channel 3 is below 4 and is skipped. Channel 4 sets
                                ' NextChnl to 6, and 5 lies between 4 and 6, so Found becomes
                                ' True.
                                If ExtChnl >= NextChnl Then
                                    NextChnl = ExtChnl + MaxCalls
                                    ' The range excludes ExtChnl itself and ends just before
                                    ' ExtChnl + MaxCalls.
                                    If Channel > ExtChnl And Channel < NextChnl Then
                                        Found = True
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                End Using
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return CInt(Found)
    End Function

    ''' <summary>
    ''' Copies requested items in requested table from passed record to destination record.
    '''  FwdBusy always; other fields for standalone and trunk (number of analog ring phases for LP).
    '''  Limited support for Line-Pack, PC-Gateway
    ''' </summary>
    ''' <param name="ExtRec">Populated Extension record</param>
    ''' <param name="DestItem">Destination record description</param>
    ''' <param name="DestOnTrunk">Destination is SIP trunk? false->standalone SIP channel</param>
    ''' <param name="CopyItems">List of paramters to copy</param>
    Public Function SIPExtensions_Copy(ExtRec As dbSIPExtension, DestItem As CopyDestItem, FeatSet As FeatureSet,
                                       DestOnTrunk As Boolean, CopyItems As HashSet(Of DeviceEnums.ItemsToCopy),
                                       ByRef RecsChanged As Boolean) As Boolean
        ' Copies the selected fields of ExtRec onto one existing SIPEXTENSIONS row of the
        ' destination device and saves it only if a value actually differed. RecsChanged reports
        ' whether anything was written. The return is False for a missing ExtRec, a missing or
        ' empty CopyItems, a missing destination row or an exception. Otherwise it is True, even
        ' if nothing changed.
        Try
            Dim SqlCmd As String
            Dim DA As DbDataAdapter
            Dim Rec As DataRow
            Dim Tbl As DataTable
            Dim RecsOkay As Boolean

            Dim DestMAC As String
            Dim WhereChnl As Integer
            Dim WhereExt As Integer
            Dim DestDevType As Integer
            Dim DestSIPLevel As DeviceEnums.SIPLevels
            Dim DestVersion As Version
            Dim IFMode As DeviceEnums.UPIPageModes = DeviceEnums.UPIPageModes.Cleared

            RecsChanged = False
            RecsOkay = True
            DestMAC = DestItem.MacNum
            DestDevType = DestItem.DevType
            DestVersion = DestItem.VersObj
            ' Looking up the destination's SIP level here decides both the extension number
            ' addressed below and which group of fields is considered further down.
            DestSIPLevel = DEVINFO(DestDevType).SIPLevel
            ' determine the locations in the destination device
            If DestOnTrunk Then
                WhereChnl = DeviceConstants.SIP_TRUNK_CHANNEL
                'does destination have sip level2?, use item num. otherwise use 1
                If DestSIPLevel = DeviceEnums.SIPLevels.Advanced Then
                    WhereExt = DestItem.ItemNum
                Else
                    WhereExt = 1
                End If
            Else
                WhereChnl = DestItem.ItemNum
                WhereExt = 1
            End If

            ' check our record and copy item list
            If ExtRec Is Nothing Then
                RecsOkay = False
            ElseIf CopyItems Is Nothing Then
                RecsOkay = False
            ElseIf CopyItems.Count = 0 Then
                RecsOkay = False
            End If

            ' are our database ready for use?
            If RecsOkay Then
                ' if yes then set the sql command to get a record from the SIPEXTENSIONS table
                ' and load that record into a data table
                SqlCmd = "SELECT * FROM SIPEXTENSIONS WHERE (MacNum='" & FixString(DestMAC) & "') AND (Channel=" & WhereChnl & ") AND (ExtensionNum=" & WhereExt & ")"
                Tbl = New DataTable("SIPEXTENSIONS")
                Using Tbl
                    DA = GetDbDataAdapter(SqlCmd)
                    Using DA
                        DA.FillSchema(Tbl, SchemaType.Source)
                        DA.Fill(Tbl)

                        ' The copy never creates a destination row. A missing one simply returns
                        ' False.
                        If Tbl.Rows.Count = 0 Then
                            RecsOkay = False
                        Else 'Trunk and MP have LIMITED ext table written
                            Rec = Tbl.Rows(0)
                            'FwdBusy on trunk, standalone, LP and PCG (MP in a different mode; DA knows if ext is FwdBusy/AskGroup
                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.SIPFwdBusy) AndAlso
                                DEVINFO(DestDevType).SIPBusyVals.HasFeature(DestVersion) AndAlso
                                Rec.Item("FwdBusy") <> ExtRec.FwdBusy Then
                                Rec.Item("FwdBusy") = ExtRec.FwdBusy
                                RecsChanged = True
                            End If

                            ' Devices whose SIP level is neither Basic nor Advanced get at most
                            ' FwdBusy.
                            If DestSIPLevel = DeviceEnums.SIPLevels.Basic Then '5Bx
                                If CopyItems.Contains(DeviceEnums.ItemsToCopy.SIPPreAnnounce) AndAlso
                                    DEVINFO(DestDevType).SIPPreAnnBasic.HasFeature(DestVersion) AndAlso
                                    Rec.Item("PreAnnounce") <> ExtRec.PreAnnounce Then
                                    Rec.Item("PreAnnounce") = ExtRec.PreAnnounce
                                    RecsChanged = True
                                End If
                                If CopyItems.Contains(DeviceEnums.ItemsToCopy.SIPCallPriority) AndAlso
                                    DEVINFO(DestDevType).SIPCallPriority.HasFeature(FeatSet, DestVersion) AndAlso
                                    Rec.Item("CallPriority") <> ExtRec.CallPriority Then
                                    Rec.Item("CallPriority") = ExtRec.CallPriority
                                    RecsChanged = True
                                End If

                                ' copy Night Ring items
                                If Not DestOnTrunk Then
                                    'does this device need a night ring?
                                    If CopyItems.Contains(DeviceEnums.ItemsToCopy.SIPNightRing) AndAlso
                                            DEVINFO(DestDevType).HasSIPNightRing(FeatSet, DestVersion) Then
                                        ' NightRing is copied whenever the device supports night
                                        ' ring. The group, tone and offset below also depend on
                                        ' that same support check.
                                        If Rec.Item("NightRing") <> ExtRec.NightRing Then
                                            Rec.Item("NightRing") = ExtRec.NightRing
                                            RecsChanged = True
                                        End If

                                        'do we have a night ring group and does this device support it
                                        If CopyItems.Contains(DeviceEnums.ItemsToCopy.SIPNightRingGroup) AndAlso
                                                Rec.Item("NightRingGroup") <> ExtRec.NightRingGroup AndAlso
                                                DEVINFO(DestDevType).PropType = DeviceEnums.PropTypes.DACU2 Then
                                            IFMode = CType(UPIProps_GetIFMode(DestMAC), DeviceEnums.UPIPageModes)
                                            If DEVINFO(DestDevType).HasSIPNightRingGroup(FeatSet, DestVersion, IFMode) Then
                                                Rec.Item("NightRingGroup") = ExtRec.NightRingGroup
                                                RecsChanged = True
                                            End If
                                        End If
                                        'do we have a Night Ring tone and does this device support it
                                        If CopyItems.Contains(DeviceEnums.ItemsToCopy.SIPNightRingTone) AndAlso
                                                Rec.Item("NightRingTone") <> ExtRec.NightRingTone AndAlso
                                                DEVINFO(DestDevType).HasSIPNightRingTone(FeatSet, DestVersion) Then
                                            Rec.Item("NightRingTone") = ExtRec.NightRingTone
                                            RecsChanged = True
                                        End If
                                        'do we havr a Night Ring Offset and does this device support it
                                        If CopyItems.Contains(DeviceEnums.ItemsToCopy.SIPNightRingOffset) AndAlso
                                            Rec.Item("NightRingOffset") <> ExtRec.NightRingOffset AndAlso
                                            DEVINFO(DestDevType).HasSIPNightRingOffset(FeatSet, DestVersion) Then
                                            Rec.Item("NightRingOffset") = ExtRec.NightRingOffset
                                            RecsChanged = True
                                        End If
                                    End If
                                End If   'if we are not on a trunk

                            ElseIf DestSIPLevel = DeviceEnums.SIPLevels.Advanced Then
                                'announce all overrides all for all SIP level 2 devices
                                If CopyItems.Contains(DeviceEnums.ItemsToCopy.SIPEAorEODisable) AndAlso
                                (Rec.Item("AnnounceAll") <> ExtRec.AnnounceAll Or Rec.Item("OverrideAll") <> ExtRec.OverrideAll) Then
                                    Rec.Item("AnnounceAll") = ExtRec.AnnounceAll
                                    Rec.Item("OverrideAll") = ExtRec.OverrideAll
                                    RecsChanged = True
                                End If

                                ' NightRing is handled before PreAnnounce and StorePlay on
                                ' purpose: the checks below read the row's updated NightRing
                                ' value.
                                If CopyItems.Contains(DeviceEnums.ItemsToCopy.SIPNightRing) AndAlso
                                            Rec.Item("NightRing") <> ExtRec.NightRing Then
                                    Rec.Item("NightRing") = ExtRec.NightRing
                                    'if moving into NightRing (internal audio), turn off StorePlay/PreAnnounce/PlayCount (for records with STANDALONE)
                                    If ExtRec.NightRing Then
                                        ' Switching night ring on clears PreAnnounce and StorePlay
                                        ' and sets PlayCount to 1. Those values are forced even if
                                        ' ExtRec holds others, because the later copies are
                                        ' skipped while NightRing is set.
                                        Rec.Item("PreAnnounce") = False
                                        Rec.Item("StorePlay") = False
                                        Rec.Item("PlayCount") = 1
                                    End If
                                    RecsChanged = True
                                End If

                                ' PreAnnounce is applied only when the destination row, after any
                                ' NightRing change above, is not in night ring.
                                If CopyItems.Contains(DeviceEnums.ItemsToCopy.SIPPreAnnounce) AndAlso
                                   Not Rec.Item("NightRing") AndAlso
                                   Rec.Item("PreAnnounce") <> ExtRec.PreAnnounce Then
                                    Rec.Item("PreAnnounce") = ExtRec.PreAnnounce
                                    RecsChanged = True
                                End If

                                ' StorePlay and PlayCount are copied as a pair, only when the
                                ' destination is not in night ring and the device type's
                                ' MaxStorePlay is 0.
                                If CopyItems.Contains(DeviceEnums.ItemsToCopy.SIPStorePlay) AndAlso
                                    Not Rec.Item("NightRing") AndAlso
                                    DEVINFO(DestDevType).MaxStorePlay = 0 Then
                                    If Rec.Item("StorePlay") <> ExtRec.StorePlay Then
                                        Rec.Item("StorePlay") = ExtRec.StorePlay
                                        RecsChanged = True
                                    End If
                                    If Rec.Item("PlayCount") <> ExtRec.PlayCount Then
                                        Rec.Item("PlayCount") = ExtRec.PlayCount
                                        RecsChanged = True
                                    End If
                                End If

                                'ctrltimer on trunk
                                If DestOnTrunk AndAlso DEVINFO(DestDevType).SIPCtrlTimers.HasFeature(DestVersion) Then
                                    If CopyItems.Contains(DeviceEnums.ItemsToCopy.SIPIdleTimeout) AndAlso
                                        Rec.Item("IdleTimeout") <> ExtRec.IdleTimeout Then
                                        Rec.Item("IdleTimeout") = ExtRec.IdleTimeout
                                        RecsChanged = True
                                    End If
                                    If CopyItems.Contains(DeviceEnums.ItemsToCopy.SIPCallTimer) AndAlso
                                        Rec.Item("CallTimer") <> ExtRec.CallTimer Then
                                        Rec.Item("CallTimer") = ExtRec.CallTimer
                                        RecsChanged = True
                                    End If
                                End If
                                If CopyItems.Contains(DeviceEnums.ItemsToCopy.SIPAskGroup) AndAlso
                                    DEVINFO(DestDevType).SIPAskGroup.HasFeature(DestVersion) AndAlso
                                    Rec.Item("AskGroup") <> ExtRec.AskGroup Then
                                    Rec.Item("AskGroup") = ExtRec.AskGroup
                                    RecsChanged = True
                                End If
                            End If

                            'if item was different from destination value in record, update database with new information
                            If RecsChanged Then
                                Using CB = GetDbCommandBuilder(DA)
                                    ' The command builder derives the UPDATE from the adapter's
                                    ' SELECT. Only an update is needed, because this method never
                                    ' adds rows.
                                    DA.UpdateCommand = CB.GetUpdateCommand()

                                    PerformUpdate(DA, Tbl)
                                End Using
                            End If
                        End If
                    End Using
                End Using
            End If

            ' and return value
            Return RecsOkay

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes every SIPEXTENSIONS row for the device. Returns True even when none existed, with
    ''' RecsChanged set only if at least one row was removed. An exception returns False.
    ''' </summary>
    Public Function SIPExtensions_DeleteBox(MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            Dim iRet As Integer
            Dim SqlCmd As String

            ' RecsChanged is reset before the delete, so after a failure it still reads False.
            RecsChanged = False
            'clean up the SIP Extensions
            SqlCmd = "DELETE FROM SIPEXTENSIONS WHERE (MacNum='" & FixString(MacNum) & "')"
            iRet = PerformCommand(SqlCmd)
            'if any SipEXT records were deleted
            If iRet > 0 Then
                RecsChanged = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes all extension rows of one channel of the device. The return value and RecsChanged
    ''' follow the same rules as SIPExtensions_DeleteBox.
    ''' </summary>
    Public Function SIPExtensions_DeleteChnl(MacNum As String, Channel As Integer, ByRef RecsChanged As Boolean) As Boolean
        Try
            Dim iRet As Integer
            Dim SqlCmd As String

            RecsChanged = False
            'clean up the SIP Extension
            SqlCmd = "DELETE FROM SIPEXTENSIONS WHERE (MacNum='" & FixString(MacNum) & "') AND (Channel=" & Channel & ")"
            iRet = PerformCommand(SqlCmd)
            'if any SipEXT records were deleted
            If iRet > 0 Then
                RecsChanged = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a single extension row and returns True only when exactly one row was removed. A
    ''' missing row, a delete that removed several rows, or an exception all give False.
    ''' </summary>
    Public Function SIPExtensions_Delete(MacNum As String, Channel As Integer, ExtensionNum As Integer) As Boolean
        Try
            Dim bRet As Boolean
            Dim SqlCmd As String
            Dim iRet As Integer

            bRet = False
            SqlCmd = "DELETE FROM SIPEXTENSIONS WHERE (MacNum='" & FixString(MacNum) & "') AND (Channel=" & Channel & ")" &
                    " AND (ExtensionNum=" & ExtensionNum & ")"
            iRet = PerformCommand(SqlCmd)
            If iRet = 1 Then
                bRet = True
            End If

            Return bRet

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Gets the 1st extension number of each SIP channel found in SipExtension table
    ''' </summary>
    ''' <param name="MacNum">Device mac number</param>
    ''' <param name="ChannelNums">Actual sip channel numbers of the extension numbers</param>
    ''' <returns>True if ok</returns>
    ''' <remarks>Might be used to get the list of extension numbers needed for a SIP canned msg import</remarks>
    Public Function SIPExtensions_GetLoadedFirstExtChannels(MacNum As String, ByRef ChannelNums As HashSet(Of Integer)) As Boolean
        Try
            Dim SqlCmd As String
            Dim Tbl As DataTable
            Dim ChnlNum As Integer
            Dim Row As DataRow


            ' As in SIPControl_GetLoadedNums, the caller's set is replaced first, so after a
            ' failure it holds an empty or partial set.
            ChannelNums = New HashSet(Of Integer)
            ' Selecting only the FIRST_SIP_EXT rows gives at most one entry per channel, even on
            ' channels with several extensions.
            SqlCmd = "SELECT Channel FROM SIPEXTENSIONS WHERE (MacNum='" & FixString(MacNum) & "')" &
                " AND (ExtensionNum=" & DeviceConstants.FIRST_SIP_EXT & ") ORDER BY Channel"
            Tbl = FillDataTable("SIPEXTENSIONS", SqlCmd)
            Using Tbl
                If Tbl.Rows.Count > 0 Then
                    For Each Row In Tbl.Rows
                        ChnlNum = CInt(Row("Channel"))
                        ChannelNums.Add(ChnlNum)
                    Next
                End If
            End Using
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
#End Region

End Class
