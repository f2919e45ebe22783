Imports System.Data.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess
    Inherits VoipDataAccess.AccessHost

#Region "Methods - SIPAddressList"

    ''' <summary>
    ''' (Interface Method) Gets a listing of SIP address list records that indicate boxes that are currently 
    ''' out-of-sync. (Records in the result set account for the synchronization status of device records 
    ''' flagged for deletion.)
    ''' </summary>
    Public Function SIPAddressList_GetMissingRecs(ByVal ItemMac As String,
                                                  ByRef ListRecs As List(Of dbSIPAddressList)) As Boolean
        'NOTE: Suitable after installation upgrade to ensure all boxes indicated as out-of-sync receive
        '      the SIP library and address list. Or, if there are items listed for devices which do 
        '      no longer exist in the BOXES table.
        'NOTE 2: This method does not check the 'BOXES'.'UpdateRequired' state, as the purpose of
        '        this method is to verify list membership, not up-to-date status.

        Dim BlnSuccess As Boolean
        Dim StrSql As String
        Dim DT As DataTable
        Dim RowData As DataRow
        Dim Item As dbSIPAddressList

        Try
            'initialize
            BlnSuccess = False
            ListRecs = New List(Of dbSIPAddressList)

            'assemble query
            'NOTE: Query results account for the synchronization status of devices flagged for deletion.
            StrSql = "SELECT A.* " &
                     "FROM SIPADDRESSLIST AS A " &
                     "LEFT OUTER JOIN BOXES AS B ON A.ItemMac=B.MacNum " &
                     "WHERE ((B.MacNum IS Null) OR (B.ScanState=" & CInt(ScanStates.StateIgnored) & ")) "
            ' Nothing or an empty string gives no ItemMac filter, so rows for every device are
            ' returned.
            If (Len(ItemMac) > 0) Then StrSql &= "AND (A.ItemMac='" & FixString(ItemMac) & "') "
            StrSql &= "ORDER BY A.ItemMac, A.MacNum, A.ItemType, A.Channel, A.BaseAddress"

            'get missing records, if any
            DT = FillDataTable("SIPADDRESSLIST", StrSql)
            Using DT
                For Each RowData In DT.Rows

                    'populate the item
                    Item = New dbSIPAddressList
                    ' CStr throws on a NULL column value, so one NULL in any row fails the whole
                    ' call and empties ListRecs.
                    Item.MacNum = CStr(RowData("MacNum"))
                    Item.ItemMac = CStr(RowData("ItemMac"))
                    Item.ItemType = CInt(RowData("ItemType"))
                    Item.Channel = CInt(RowData("Channel"))
                    Item.BaseAddress = CStr(RowData("BaseAddress"))
                    Item.ProxyAddress = CStr(RowData("ProxyAddress"))
                    Item.Description = CStr(RowData("Description"))

                    'save to the list
                    ListRecs.Add(Item)
                Next
                BlnSuccess = True
            End Using
            ' Finally still runs after this Return. BlnSuccess is True, so ListRecs keeps its
            ' rows.
            Return BlnSuccess 'exit early (Finally block will not clear 'ListRecs')

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return BlnSuccess 'exit early - return appropriate state/condition (see Finally block)
        Finally
            ' On any exception the caller receives an empty list, never a partial one.
            If (Not BlnSuccess) Then ListRecs.Clear()
        End Try
    End Function

    ''' <summary>
    ''' (Interface Method) Gets a listing of SIP address records for the indicated device, accounting for 
    ''' possible state changes, including:
    ''' * All MACs in the provided 'MacNum'
    ''' * All generic/common records (MACs: 00-00-00-00-00-00), except where the record has overridden
    '''   by a record with the same (i.e. equivalent) item key but with a specific MAC (for the device). 
    ''' </summary>
    ''' <remarks>
    ''' This method is used to produce a composite listing of all SIP entries, for a given device, 
    ''' that will be compared to those records presently stored on the device (i.e. as part of SIP 
    ''' address list synchronization). All common (MAC: 00-00-00-00-00-00) recs, except those overridden by 
    ''' device (MAC)-specific recs, will be applied, followed by any device-specific recs.
    ''' </remarks>
    Public Function SIPAddressList_GetList(ByVal MacNum As String,
                                           ByRef ListRecs As List(Of dbSIPAddressList)) As Boolean
        Dim BlnSuccess As Boolean
        Dim StrSql As String
        Dim DT As DataTable
        Dim RowData As DataRow
        Dim Item As dbSIPAddressList
        Dim BlnAccepted As Boolean

        Try
            'initialize
            BlnSuccess = False
            ListRecs = New List(Of dbSIPAddressList)

            'get the common and device-specific records
            StrSql = "SELECT * " &
                     "FROM SIPADDRESSLIST " &
                     "WHERE (MacNum='" & smSIPAddrCommon & "') " &
                     "OR (MacNum='" & FixString(MacNum) & "') " &
                     "ORDER BY ItemMac, ItemType, Channel, BaseAddress, MacNum DESC"

            'NOTE: The sorting is important, so that, when effectively unique entries are encountered, those which 
            '      have been provided on the device-specific (MacNum=[device]) take precedence over those which 
            '      are common (MacNum='00-00-00-00-00-00')
            DT = FillDataTable("SIPADDRESSLIST", StrSql)
            ' Item starts as Nothing, so the first row is always accepted.
            Using DT
                Item = Nothing
                For Each RowData In DT.Rows

                    'check whether the same unique key was already accepted
                    BlnAccepted = True
                    ' Each row is compared only with the last accepted row, so duplicates are
                    ' caught only when they sit next to each other. The ORDER BY must keep
                    ' ItemMac, ItemType, Channel and BaseAddress ahead of MacNum for that to hold.
                    If (Item IsNot Nothing) Then
                        If ((RowData("ItemMac") = Item.ItemMac) And
                            (RowData("ItemType") = Item.ItemType) And
                            (RowData("Channel") = Item.Channel)) Then

                            ' Identity rows count as duplicates on ItemMac, ItemType and Channel
                            ' alone. TrunkExt rows also need a BaseAddress that matches ignoring
                            ' case. Any other ItemType value is never treated as a duplicate.
                            If (Item.ItemType = SIPAddressType.Identity) Then
                                'do not duplicate the same audio channel entry
                                BlnAccepted = False
                            ElseIf (Item.ItemType = SIPAddressType.TrunkExt) Then
                                'do not duplicate the same SIP entry (same base address)
                                If (UCase(RowData("BaseAddress")) = UCase(Item.BaseAddress)) Then BlnAccepted = False
                            End If

                            'when the last accepted entry was a common one and this one is device-specific,
                            'replace the common entry with the device-specific one
                            If (Not BlnAccepted) Then
                                ' A duplicate is kept in place of the earlier row only when the
                                ' earlier row belongs to another MacNum and this row belongs to
                                ' the requested device. Two rows for the same MacNum, or a common
                                ' row after a device-specific one, leave the earlier row in the
                                ' list.
                                If (Item.MacNum <> MacNum) AndAlso (RowData("MacNum") = MacNum) Then
                                    ' Item always refers to the last element added to ListRecs, so
                                    ' RemoveAt(Count - 1) drops exactly the common row that this
                                    ' device-specific row replaces.
                                    ListRecs.RemoveAt(ListRecs.Count - 1)
                                    BlnAccepted = True
                                End If
                            End If
                        End If
                    End If

                    'save the record, if valid
                    If (BlnAccepted) Then

                        'populate the item
                        Item = New dbSIPAddressList
                        ' A NULL in any of these columns throws, and the call fails with an empty
                        ' list.
                        Item.MacNum = CStr(RowData("MacNum"))
                        Item.ItemMac = CStr(RowData("ItemMac"))
                        Item.ItemType = CInt(RowData("ItemType"))
                        Item.Channel = CInt(RowData("Channel"))
                        Item.BaseAddress = CStr(RowData("BaseAddress"))
                        Item.ProxyAddress = CStr(RowData("ProxyAddress"))
                        Item.Description = CStr(RowData("Description"))

                        'save to the list
                        ListRecs.Add(Item)
                    End If
                Next
                BlnSuccess = True
            End Using
            Return BlnSuccess 'exit early (Finally block will not clear 'ListRecs')

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return BlnSuccess 'exit early - return appropriate state/condition (see Finally block)
        Finally
            ' On failure ListRecs is emptied, so callers never act on a partially merged list.
            If (Not BlnSuccess) Then ListRecs.Clear()
        End Try
    End Function

    ''' <summary>
    ''' (Interface Method) Returns an indication if any missing SIP address list records exist.
    ''' </summary>
    Public Function SIPAddressList_MissingRecsExist() As Boolean
        Dim BlnSuccess As Boolean
        Dim StrSql As String

        Try
            'initialize
            BlnSuccess = False

            'check for any missing records
            StrSql = "SELECT COUNT(*) " &
                     "FROM (" &
                     "SELECT DISTINCT A.ItemMac " &
                     "FROM SIPADDRESSLIST AS A " &
                     "LEFT OUTER JOIN BOXES AS B ON A.ItemMac=B.MacNum " &
                     "WHERE (B.MacNum IS Null) OR (B.ScanState=" & CInt(ScanStates.StateIgnored) & "))"
            ' Counts distinct ItemMac values matching the same conditions as
            ' SIPAddressList_GetMissingRecs, without the ItemMac filter. Any count above zero
            ' returns True.
            If (ExecuteIntQuery(StrSql) > 0) Then BlnSuccess = True
            Return BlnSuccess 'exit early

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return BlnSuccess 'exit early - return appropriate state/condition
        End Try
    End Function

    ''' <summary>
    ''' (Interface Method) Process updates to the SIPADDRESSLIST table, related to box replacement. Check for 
    ''' and resolve address list conflicts.
    ''' </summary>
    Public Function SIPAddressList_ReplaceDevice(ByVal OldMac As String, ByVal NewMac As String) As Boolean
        'NOTE: Per current meeting minutes (09 Nov 2015), existing records for the target 
        '      replacement should be DELETED to resolve any potential conflicts and ensure
        '      that the source address list is loaded to the target before deployment.

        Dim BlnSuccess As Boolean = True
        Dim StrSql As String
        Dim StrOldMac, StrNewMac As String
        Dim BlnChanges As Boolean = False
        Dim HashUpdateBoxes As HashSet(Of String) = Nothing

        Try
            'eval params
            If String.IsNullOrWhiteSpace(OldMac) Or String.IsNullOrWhiteSpace(NewMac) Then
                ' A blank or Nothing MAC on either side returns False without touching the table.
                BlnSuccess = False
            Else
                'get escaped vals
                StrOldMac = FixString(OldMac)
                StrNewMac = FixString(NewMac)

                'delete conflicting target recs, if any
                Using PrepCmd As DbCommand = GetDbCommand()
                    If (BlnSuccess) Then
                        ' Entries already stored for NewMac are removed first, so renamed rows
                        ' from OldMac do not collide with them. Boxes reported in HashUpdateBoxes
                        ' count as a list change.
                        If Not SIPAddressList_DeleteItems(NewMac, HashUpdateBoxes) Then
                            BlnSuccess = False
                        ElseIf (HashUpdateBoxes IsNot Nothing) AndAlso (HashUpdateBoxes.Count > 0) Then
                            BlnChanges = True
                        End If
                    End If

                    'update item mac recs
                    If (BlnSuccess) Then
                        ' Moving items to the new ItemMac counts as a change only if at least one
                        ' row was updated.
                        StrSql = "UPDATE SIPADDRESSLIST SET ItemMac='" & StrNewMac & "' WHERE (ItemMac='" & StrOldMac & "')"
                        PrepCmd.CommandText = StrSql
                        If PerformCommand(PrepCmd) > 0 Then BlnChanges = True
                    End If

                    'update dev mac recs
                    If (BlnSuccess) Then
                        StrSql = "UPDATE SIPADDRESSLIST SET MacNum='" & StrNewMac & "' WHERE (MacNum='" & StrOldMac & "')"
                        PrepCmd.CommandText = StrSql
                        ' The row count from this rename is ignored and does not set BlnChanges.
                        PerformCommand(PrepCmd)
                        'NOTE: Care should be taken to ensure that old records don't block/conflict with the PK constraints.
                        '      This may occur when they differ by ONLY the followings fields:
                        '      * ProxyAddress
                        '      * Description
                        '      * MacNum (should we get that far)
                    End If

                    'set new dev/box sync state
                    If (BlnSuccess) Then
                        'set current dev def/sip library sync state, if list changed
                        'NOTE: Rationale is as follows:
                        '      - A list(s) for the new MAC has (LIKELY) been SCANNED or learned
                        '        [prior to box replacement]
                        '      - The list probably differs from that which the source box had
                        '        [which is destined for the target]
                        '      - Therefore, the device definition/sip libr sync status should be set 
                        '        to prompt for library reload [to ensure proper target SIP config/function]
                        If (BlnChanges) Then
                            ' Devices are flagged by device condition, not just NewMac. A failure
                            ' to flag makes the whole call return False after the table changes
                            ' above have already run.
                            If Not Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.SIPAddressList) Then BlnSuccess = False
                        End If
                    End If
                End Using
            End If

        Catch ex As Exception
            ' Commands that ran before the exception are not undone here.
            BlnSuccess = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return BlnSuccess
    End Function

    ''' <summary>
    ''' (Interface Method) Reconciles the SIPADDRESSLIST and BOXES tables, with the following updates as required:
    ''' * BOXES - The 'UpdateRequired' value of each device in the list is changed to 'TRUE', as appropriate
    ''' * SIPADDRESSLIST - Common entries which differ from the source are updated; common entries no longer
    '''   present in the source are deleted.
    ''' * SIPADDRESSLIST - New records, stored in the expected state (stored value), are created.
    ''' * SIPADDRESSLIST - Any records for device-specific MACs whose unique key matches a source record are deleted.
    ''' </summary>
    Public Function SIPAddressList_Synchronize(ByVal SingleMac As String,
                                               ByRef UpdateBoxes As List(Of String)) As Boolean
        Dim BlnSuccess As Boolean = True
        Dim I As Integer
        Dim StrSql As String
        Dim StrKey As String
        Dim StrDevMac As String
        Dim StrItemMac As String
        Dim IntItemType As SIPAddressType
        Dim IntChannel, IntExtensionNum As Integer
        Dim StrBaseAddress, StrProxyAddress, StrDescription As String
        Dim StrDevCond As String
        Dim StrDataAdaptersTbl_Boxes As String
        Dim StrDataTableName_OldList As String
        Dim StrDataTableName_NewList As String
        Dim StrDataTableName_Src As String
        Dim BlnUpdateBoxRecord As Boolean
        Dim BlnDatabaseChanged_OldList As Boolean
        Dim BlnDatabaseChanged_NewList As Boolean
        Dim BlnDeleteItem As Boolean
        Dim BlnAddRec, BlnRecMatched As Boolean
        Dim List As List(Of String) = Nothing
        Dim ListEvaluated As List(Of String) = Nothing
        Dim ListValid As List(Of String) = Nothing
        Dim DS As DataSet
        Dim DR_Boxes, DR_NewList, DR_SrcList, DR_OldList As DataRow
        Dim AryRecs() As DataRow

        Try
            'NOTES: LOGIC
            '       1. Determine all devices whose 'UpdateRequired' flag is FALSE (i.e. synchronized)
            '       2. Load the source address list items and the current address list items
            '       3. Reconcile lists:
            '          - update/delete/insert records as required
            '       4. Set 'UpdateRequired' flag for each device whose address list changed

            Const ModBoxesTableName As String = "BOXES"
            Const ModListTableName_OldList As String = "OLDLIST"
            Const ModListTableName_NewList As String = "NEWLIST"
            Const ModListTableName_Src As String = "SRCLIST"

            'initialize
            BlnSuccess = True
            BlnUpdateBoxRecord = False
            BlnDatabaseChanged_OldList = False
            BlnDatabaseChanged_NewList = False
            StrDataAdaptersTbl_Boxes = ModBoxesTableName
            StrDataTableName_OldList = ModListTableName_OldList
            StrDataTableName_NewList = ModListTableName_NewList
            StrDataTableName_Src = ModListTableName_Src
            UpdateBoxes = New List(Of String)

            'make sure provided condition set has at least one valid cond.
            StrDevCond = DevConds_Build(New DevConditionParams(DeviceEnums.DevConditionTypes.SIPAddressList))
            If (StrDevCond.Length = 0) Then
                BlnSuccess = False
            Else

                'load the BOXES table
                StrSql = "SELECT MacNum, UpdateRequired " &
                         "FROM BOXES " &
                         "WHERE (ScanState=" & CInt(ScanStates.StateLoaded) & ") AND " & StrDevCond
                DS = New DataSet
                Using DS
                    Using DA_Boxes As DbDataAdapter = GetDbDataAdapter(StrSql)

                        ' FillSchema loads key information for the table. The later Select filters
                        ' and the command builder work against that schema.
                        DA_Boxes.FillSchema(DS, SchemaType.Source, StrDataAdaptersTbl_Boxes)
                        DA_Boxes.Fill(DS, StrDataAdaptersTbl_Boxes)
                        ' With no rows, the whole SIPADDRESSLIST table is emptied, common entries
                        ' included, and the method returns True with UpdateBoxes empty. The result
                        ' also comes back empty when StrDevCond filters out every StateLoaded box.
                        If (DS.Tables(StrDataAdaptersTbl_Boxes).Rows.Count = 0) Then
                            'delete all remaining items in the address list
                            'NOTE: An empty BOXES rec set should be treated 
                            '      as an indication that ALL devices have been 
                            '      deleted. 
                            StrSql = "DELETE FROM SIPADDRESSLIST"
                            PerformCommand(StrSql)
                        Else

                            'initialize the lists
                            List = New List(Of String)
                            ListEvaluated = New List(Of String)
                            ListValid = New List(Of String)

                            'iterate each device on the network list - initialize list of evaluated devices
                            For Each DR_Boxes In DS.Tables(StrDataAdaptersTbl_Boxes).Rows

                                'only consider boxes not yet pending update
                                If Not DR_Boxes("UpdateRequired") Then
                                    'save the MAC 
                                    StrDevMac = CStr(DR_Boxes("MacNum"))
                                    ' ListEvaluated holds only boxes whose UpdateRequired is False
                                    ' at load time. It is the upper bound for every box that can
                                    ' end up in UpdateBoxes.
                                    ListEvaluated.Add(StrDevMac)
                                End If
                            Next

                            'add the SipAddrListUpd override conds
                            StrDevCond = DevConds_Build(New DevConditionParams("B", DeviceEnums.DevConditionTypes.SIPAddressList))
                            ' The condition is built with alias "B" so that it matches the BOXES
                            ' alias in the EXISTS subquery below.
                            If (StrDevCond.Length = 0) Then
                                BlnSuccess = False
                            Else
                                StrSql = "SELECT S.* " &
                                         "FROM AllSIPAddressQuery AS S " &
                                         "WHERE (EXISTS (SELECT B.MacNum " &
                                                        "FROM BOXES AS B " &
                                                        "WHERE (B.MacNum=S.MacNum) " &
                                                        "AND (B.ScanState=" & CInt(ScanStates.StateLoaded) & ") " &
                                                        "AND " & StrDevCond & ")) "
                                ' With SingleMac set, both the source and current lists are
                                ' limited to that device. The reconcile pass can then delete only
                                ' that device's rows.
                                If (Len(SingleMac) > 0) Then StrSql &= "AND (S.MacNum='" & FixString(SingleMac) & "') "
                                StrSql &= "ORDER BY S.MacNum, S.Channel, S.ExtensionNum"

                                'load the source records
                                Using DA_SrcList As DbDataAdapter = GetDbDataAdapter(StrSql)
                                    DA_SrcList.FillSchema(DS, SchemaType.Source, StrDataTableName_Src)
                                    DA_SrcList.Fill(DS, StrDataTableName_Src)
                                End Using

                                'load the current address list records
                                StrSql = "SELECT S.* " &
                                         "FROM SIPADDRESSLIST AS S INNER JOIN BOXES AS B ON S.ItemMac=B.MacNum " &
                                         "WHERE (B.ScanState=" & CInt(ScanStates.StateLoaded) & ") "
                                If (Len(SingleMac) > 0) Then StrSql &= "AND (S.ItemMac='" & FixString(SingleMac) & "') "
                                StrSql &= "ORDER BY S.ItemMac, S.MacNum"

                                'NOTE: The OLDLIST dataset is updated with any item changes/deletions;
                                '      the NEWLIST dataset receives any additions.
                                Using DA_OldList As DbDataAdapter = GetDbDataAdapter(StrSql),
                                      DA_NewList As DbDataAdapter = GetDbDataAdapter("SELECT * FROM SIPADDRESSLIST WHERE 1=2")
                                    DA_OldList.FillSchema(DS, SchemaType.Source, StrDataTableName_OldList)
                                    DA_OldList.Fill(DS, StrDataTableName_OldList)
                                    ' NEWLIST is filled from a query that never returns rows. It
                                    ' holds only the schema and receives inserts.
                                    DA_NewList.FillSchema(DS, SchemaType.Source, StrDataTableName_NewList)
                                    DA_NewList.Fill(DS, StrDataTableName_NewList)

                                    If (DS.Tables(StrDataTableName_Src).Rows.Count > 0) Then

                                        'enumerate all SIP sources
                                        For Each DR_SrcList In DS.Tables(StrDataTableName_Src).Rows

                                            'initialize
                                            BlnAddRec = True
                                            List.Clear()
                                            ' GetRange returns a new list, so clearing or editing
                                            ' List for one source row never changes ListEvaluated.
                                            ' Each source row starts with every evaluated box as a
                                            ' candidate for UpdateRequired.
                                            List = ListEvaluated.GetRange(0, ListEvaluated.Count)

                                            'extract data from the src table
                                            StrItemMac = CStr(DR_SrcList("MacNum"))
                                            IntChannel = CInt(DR_SrcList("Channel"))
                                            IntExtensionNum = CInt(DR_SrcList("ExtensionNum"))
                                            StrBaseAddress = CStr(DR_SrcList("BaseAddress"))
                                            StrProxyAddress = CStr(DR_SrcList("ProxyAddress"))
                                            StrDescription = CStr(DR_SrcList("Description"))

                                            'determine the item type (i.e. whether audio or SIP)
                                            If (IntChannel = DeviceConstants.SIP_TRUNK_CHANNEL) And (IntExtensionNum >= 1) Then
                                                ' Only channel 9999 with an extension number of 1 or
                                                ' more is TrunkExt. Every other combination, including
                                                ' channel 9999 with extension 0 or less, is Identity.
                                                IntItemType = SIPAddressType.TrunkExt
                                            Else
                                                IntItemType = SIPAddressType.Identity
                                            End If

                                            'get the matching items in the current list
                                            If DS.Tables(StrDataTableName_OldList).Rows.Count > 0 Then
                                                AryRecs = Nothing
                                                StrSql = ("(ItemMac='" & FixString(StrItemMac) & "') AND " _
                                                         & "(ItemType=" & IntItemType & ") AND " _
                                                         & "(Channel=" & IntChannel & ")")
                                                ' TrunkExt items are keyed by base address as well, so
                                                ' several TrunkExt rows can share a channel. Identity
                                                ' items are keyed by channel alone.
                                                If (IntItemType = SIPAddressType.TrunkExt) Then StrSql &= " AND (BaseAddress='" & FixString(StrBaseAddress) & "')"
                                                ' DataTable.Select returns only current rows by
                                                ' default, so rows already deleted by an earlier
                                                ' source row are not matched again. With the default
                                                ' DataTable.CaseSensitive of False, the filter can
                                                ' match a BaseAddress that differs only in case.
                                                AryRecs = DS.Tables(StrDataTableName_OldList).Select(StrSql)
                                                If (AryRecs.Length > 0) Then

                                                    'iterate each matched SIP address key - may be more than one
                                                    For I = 0 To AryRecs.Length - 1
                                                        DR_OldList = AryRecs(I)

                                                        StrDevMac = CStr(DR_OldList("MacNum"))

                                                        'does the rec data match
                                                        BlnRecMatched = True
                                                        ' These comparisons are binary (case-sensitive). A
                                                        ' row matched by the case-insensitive filter above
                                                        ' but differing in case is treated as changed and
                                                        ' rewritten with the source values.
                                                        If (StrComp(CStr(DR_OldList("BaseAddress")), StrBaseAddress, CompareMethod.Binary) <> 0) _
                                                               Or (StrComp(CStr(DR_OldList("ProxyAddress")), StrProxyAddress, CompareMethod.Binary) <> 0) _
                                                               Or (StrComp(CStr(DR_OldList("Description")), StrDescription, CompareMethod.Binary) <> 0) Then
                                                            BlnRecMatched = False
                                                        End If

                                                        ' Finding any common row clears BlnAddRec, even if
                                                        ' an earlier matched row in this loop was
                                                        ' device-specific.
                                                        If (StrDevMac = smSIPAddrCommon) Then

                                                            'a common entry exists for this key; no new record is needed
                                                            BlnAddRec = False
                                                            If (BlnRecMatched) Then

                                                                'the common entry is up-to-date; keep it
                                                                StrKey = SIPAddressList_BuildKey(StrItemMac, IntItemType, IntChannel, StrBaseAddress)
                                                                ' ListValid keys are built from the source values.
                                                                ' The reconcile pass builds keys from stored rows
                                                                ' with the same function, so both sides must pass
                                                                ' the same four fields.
                                                                ListValid.Add(StrKey)
                                                                ' A common row that is already up to date leaves the
                                                                ' device lists unchanged, so no box is flagged for
                                                                ' this source row. An outdated common row keeps all
                                                                ' evaluated boxes in List, so all of them get
                                                                ' flagged.
                                                                List.Clear()
                                                            Else

                                                                'the common entry differs; update it
                                                                DR_OldList("BaseAddress") = StrBaseAddress
                                                                DR_OldList("ProxyAddress") = StrProxyAddress
                                                                DR_OldList("Description") = StrDescription
                                                                ' The updated row is now Modified rather than
                                                                ' Unchanged. The reconcile pass below skips it, so
                                                                ' it survives even though its key was never added to
                                                                ' ListValid.
                                                                BlnDatabaseChanged_OldList = True
                                                            End If
                                                        Else

                                                            'a device-specific entry exists for this key; delete it
                                                            DR_OldList.Delete()
                                                            ' Any device-specific row with the same key as a
                                                            ' source row is deleted, whether or not its data
                                                            ' matches. The common row, existing or new, takes
                                                            ' its place.
                                                            BlnDatabaseChanged_OldList = True

                                                            'keep track of the boxes whose list changed
                                                            If (UpdateBoxes.Count < ListEvaluated.Count) Then
                                                                If (BlnRecMatched) Then
                                                                    ' A device-specific row identical to the source
                                                                    ' leaves that device's effective list unchanged once
                                                                    ' the common row replaces it, so the device is taken
                                                                    ' off the candidates. A differing row adds the
                                                                    ' device.
                                                                    If (List.Contains(StrDevMac)) Then List.Remove(StrDevMac)
                                                                ElseIf Not (List.Contains(StrDevMac)) Then
                                                                    List.Add(StrDevMac)
                                                                End If
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                            End If

                                            'create a new common entry in the address list table, if no common match was found
                                            If (BlnAddRec) Then
                                                DR_NewList = DS.Tables(StrDataTableName_NewList).NewRow
                                                ' New rows are always common entries. The source
                                                ' MacNum becomes ItemMac.
                                                DR_NewList("MacNum") = smSIPAddrCommon
                                                DR_NewList("ItemMac") = StrItemMac
                                                DR_NewList("ItemType") = IntItemType
                                                DR_NewList("Channel") = IntChannel
                                                DR_NewList("BaseAddress") = StrBaseAddress
                                                DR_NewList("ProxyAddress") = StrProxyAddress
                                                DR_NewList("Description") = StrDescription
                                                DS.Tables(StrDataTableName_NewList).Rows.Add(DR_NewList)
                                                BlnDatabaseChanged_NewList = True
                                            End If

                                            'keep track of touched boxes
                                            If (List.Count > 0) Then
                                                If (UpdateBoxes.Count < ListEvaluated.Count) Then
                                                    For I = 0 To List.Count - 1
                                                        StrDevMac = List.Item(I)
                                                        If Not (UpdateBoxes.Contains(StrDevMac)) Then
                                                            ' Devices not in ListEvaluated, such as those
                                                            ' already pending update, are never added here.
                                                            If (ListEvaluated.Contains(StrDevMac)) Then UpdateBoxes.Add(StrDevMac)
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Next
                                    End If

                                    'reconcile the item records
                                    If (DS.Tables(StrDataTableName_OldList).Rows.Count > 0) Then
                                        For Each DR_OldList In DS.Tables(StrDataTableName_OldList).Rows
                                            ' Only rows untouched by the source pass are
                                            ' considered. Every Unchanged device-specific row is
                                            ' deleted, because it has no matching source row. An
                                            ' Unchanged common row survives only if its key is in
                                            ' ListValid.
                                            If (DR_OldList.RowState = DataRowState.Unchanged) Then

                                                'reset the delete predicate
                                                BlnDeleteItem = True

                                                'extract data from the current table
                                                StrDevMac = CStr(DR_OldList("MacNum"))
                                                If (StrDevMac = smSIPAddrCommon) Then

                                                    'extract the key info
                                                    StrItemMac = CStr(DR_OldList("ItemMac"))
                                                    IntItemType = CType(DR_OldList("ItemType"), SIPAddressType)
                                                    IntChannel = CInt(DR_OldList("Channel"))
                                                    StrBaseAddress = CStr(DR_OldList("BaseAddress"))

                                                    'build the key
                                                    StrKey = SIPAddressList_BuildKey(StrItemMac, IntItemType, IntChannel, StrBaseAddress)

                                                    'determine if there is match to the above address list item
                                                    If (ListValid.Contains(StrKey)) Then
                                                        BlnDeleteItem = False   'there's a matching common item
                                                    End If
                                                End If

                                                'delete any no longer present item
                                                If (BlnDeleteItem) Then
                                                    DR_OldList.Delete()
                                                    BlnDatabaseChanged_OldList = True

                                                    'add box ID to change list
                                                    If (UpdateBoxes.Count < ListEvaluated.Count) Then

                                                        'when a common item is deleted, every evaluated box's SIP address list 
                                                        '   should be updated; otherwise, only the box of the device-specific item
                                                        If (StrDevMac = smSIPAddrCommon) Then
                                                            For I = 0 To ListEvaluated.Count - 1
                                                                StrDevMac = ListEvaluated.Item(I)
                                                                If Not (UpdateBoxes.Contains(StrDevMac)) Then UpdateBoxes.Add(StrDevMac)
                                                            Next
                                                        Else
                                                            If Not (UpdateBoxes.Contains(StrDevMac)) Then
                                                                If (ListEvaluated.Contains(StrDevMac)) Then UpdateBoxes.Add(StrDevMac)
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If

                                    'update any changed devices to set their BOXES.UpdateRequired flag
                                    If (UpdateBoxes.Count > 0) Then
                                        If (Not DS.Tables(StrDataAdaptersTbl_Boxes) Is Nothing) Then

                                            'iterate the updateboxes list to determine the 'UpdateRequired' status
                                            For I = UpdateBoxes.Count - 1 To 0 Step -1
                                                AryRecs = Nothing
                                                StrSql = "(MacNum='" & FixString(UpdateBoxes.Item(I)) & "') " &
                                                         "AND " & BoolCond("UpdateRequired", False)
                                                AryRecs = DS.Tables(StrDataAdaptersTbl_Boxes).Select(StrSql)
                                                ' No row with UpdateRequired False was found for
                                                ' this MAC, so it is dropped from UpdateBoxes. On
                                                ' return, the list names only boxes this call
                                                ' flagged.
                                                If (AryRecs.Length = 0) Then

                                                    'remove the box from the update list (already pending update)
                                                    UpdateBoxes.RemoveAt(I)
                                                Else
                                                    DR_Boxes = AryRecs(0)

                                                    'set the flag
                                                    DR_Boxes("UpdateRequired") = True
                                                    BlnUpdateBoxRecord = True
                                                End If
                                            Next
                                        End If
                                    End If

                                    'update the current list in the DB
                                    If (BlnDatabaseChanged_OldList) Then
                                        ' OLDLIST holds only modified and deleted rows, so only
                                        ' delete and update commands are generated. NEWLIST gets
                                        ' only an insert command and BOXES only an update command.
                                        Using cmd As DbCommandBuilder = GetDbCommandBuilder(DA_OldList)
                                            DA_OldList.DeleteCommand = cmd.GetDeleteCommand()
                                            DA_OldList.UpdateCommand = cmd.GetUpdateCommand()
                                            PerformUpdate(DA_OldList, DS.Tables(StrDataTableName_OldList))
                                        End Using
                                    End If
                                    'insert the new records in the DB
                                    If (BlnDatabaseChanged_NewList) Then
                                        Using cmd As DbCommandBuilder = GetDbCommandBuilder(DA_NewList)
                                            DA_NewList.InsertCommand = cmd.GetInsertCommand()
                                            PerformUpdate(DA_NewList, DS.Tables(StrDataTableName_NewList))
                                        End Using
                                    End If
                                    'update the BOXES table in the DB
                                    If (BlnUpdateBoxRecord) Then
                                        Using cmd As DbCommandBuilder = GetDbCommandBuilder(DA_Boxes)
                                            DA_Boxes.UpdateCommand = cmd.GetUpdateCommand()
                                            PerformUpdate(DA_Boxes, DS.Tables(StrDataAdaptersTbl_Boxes))
                                        End Using
                                    End If
                                End Using
                            End If
                        End If 'does the BOXES table have recs
                    End Using
                End Using 'get the list of boxes 'B'
            End If    'should proceed with synchronization

            ' False here comes only from an empty device condition. A call that changed nothing
            ' still returns True.
            Return BlnSuccess 'exit early

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' UpdateBoxes is not cleared on this path and may hold boxes that were collected but
            ' never written.
            Return False 'exit early - return appropriate state/condition
        End Try
    End Function

    ''' <summary>
    ''' (Interface Method) Update an address list item description.
    ''' </summary>
    ''' <remarks>
    ''' The 'UpdateRequired' flag for the device will need to be set only if the 
    ''' description is changed.
    ''' </remarks>
    Public Function SIPAddressList_UpdateDesc(ByVal ItemMac As String, ByVal Channel As Integer,
                                              ByVal NewDesc As String, ByVal OldDesc As String,
                                              ByRef ListChanged As Boolean) As Boolean

        Dim StrSql As String

        Try
            ' The comparison is binary, so a change that differs only in case still updates the
            ' rows.
            ListChanged = False

            'update description if changed
            If StrComp(NewDesc, OldDesc, CompareMethod.Binary) <> 0 Then

                'update the record description
                StrSql = "UPDATE SIPADDRESSLIST " &
                         "SET Description='" & FixString(NewDesc) & "' " &
                         "WHERE (ItemMac='" & FixString(ItemMac) & "') " &
                         "AND (Channel=" & Channel & ") " &
                         "AND (ItemType=" & SIPAddressType.Identity & ")"
                ' Only Identity rows are updated, for every MacNum, common and device-specific, that
                ' has this ItemMac and Channel. ListChanged is True only when at least one row was
                ' changed.
                If PerformCommand(StrSql) > 0 Then ListChanged = True
            End If

            ' True means no error occurred, even when no row matched.
            Return True 'exit early

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False 'exit early - return appropriate state/condition
        End Try
    End Function

#End Region

#Region "Methods - SIPAudioGroups"

    ''' <summary>
    ''' (Interface Method) Creates a SIP audio group database record.
    ''' </summary>
    Public Function SIPAudioGroups_Add(ByVal GroupRecs As List(Of dbSIPAudioGroup)) As Boolean
        Dim BlnSuccess As Boolean
        Dim StrSql As String
        Dim Item As dbSIPAudioGroup

        Try
            ' A Nothing or empty GroupRecs inserts nothing and returns True.
            BlnSuccess = True

            'eval params
            If (Not GroupRecs Is Nothing) AndAlso (GroupRecs.Count > 0) Then

                'assemble query
                StrSql = "INSERT INTO SIPAUDIOGROUPS " &
                         "([MacNum], [Channel], [ExtensionNum], [GroupID]) " &
                         "VALUES (?,?,?,?)"

                'exec insert SQLs
                Using PrepCmd As DbCommand = GetDbCommand(StrSql)
                    For Each Item In GroupRecs
                        ' The same command is reused for every record, so the parameters from the
                        ' previous record must be cleared first.
                        PrepCmd.Parameters.Clear()
                        ' The placeholders are positional "?" markers, so parameters must be added
                        ' in the order of the column list.
                        PrepCmd.Parameters.Add(GetDbParameter("@MacNum", Item.MacNum))
                        PrepCmd.Parameters.Add(GetDbParameter("@Channel", Item.Channel))
                        PrepCmd.Parameters.Add(GetDbParameter("@ExtensionNum", Item.ExtensionNum))
                        PrepCmd.Parameters.Add(GetDbParameter("@GroupID", Item.GroupID))
                        ' A record that does not insert exactly one row makes the result False,
                        ' but the loop goes on with the remaining records.
                        If (PerformCommand(PrepCmd) <> 1) Then BlnSuccess = False
                    Next
                End Using
            End If
            Return BlnSuccess 'do early exit

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' Records inserted before the exception are not removed here.
            Return False 'do early exit
        End Try
    End Function

    ''' <summary>
    ''' (Interface Method) Delete all SIP audio group database records for the indicated box.
    ''' </summary>
    Public Function SIPAudioGroups_DeleteBox(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim StrSql As String

        Try
            RecsChanged = False

            'remove database record(s)
            StrSql = "DELETE FROM SIPAUDIOGROUPS " &
                     "WHERE (MacNum='" & FixString(MacNum) & "')"
            ' True is returned even when no row was deleted. RecsChanged tells the caller whether
            ' anything was removed.
            If (PerformCommand(StrSql) > 0) Then RecsChanged = True

            'process done 
            Return True 'do early exit

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False 'do early exit
        End Try
    End Function

    ''' <summary>
    ''' (Interface Method) Delete the SIP audio group database record for the indicated box/group.
    ''' </summary>
    Public Function SIPAudioGroups_DeleteBoxGroup(ByVal MacNum As String, ByVal GroupID As String,
                                                  ByRef RecsChanged As Boolean) As Boolean
        Dim StrSql As String

        Try
            RecsChanged = False

            'remove database record(s)
            StrSql = "DELETE FROM SIPAUDIOGROUPS " &
                     "WHERE (MacNum='" & FixString(MacNum) & "') " &
                     "AND (GroupID='" & FixString(GroupID) & "')"
            ' Only the record for this MacNum and GroupID pair is removed. RecsChanged stays False
            ' when no record matched.
            If (PerformCommand(StrSql) > 0) Then RecsChanged = True

            'process done 
            Return True 'do early exit

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False 'do early exit

        End Try
    End Function

#End Region

End Class
