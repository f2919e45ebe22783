#Region "Imports"
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo.DeviceEnums
#End Region '    ACCESS-BASE

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Constructors"
    'CLASS PRIVATE VARIABLES
    'CLASS PROPERTIES
    'CLASS METHODS
#End Region '    CLASS

#Region "Device Information"
#End Region '    DeviceInfo

#Region "BoxList (Private)"

#End Region '    BoxList-IP

#Region "BoxList (REPLACE, SYNCHRONIZE)"
    'Replaces one box (OldNac) with another (NewMac) the overall purpose is 
    'so that new boxes...will show up in the system where old one used to be
    'and they won't have to rebuild their system from para files, configs, layouts, etc.


    '2015-09-19 This function may no longer be necessary...
    Public Function BoxList_ReplaceDevice(ByVal OldMac As String, ByVal NewMac As String) As Boolean
        'This will delete all items from BoxList sections linked to NewMac
        'And then replace the device from the BoxList associated with OldMac with NewMac
        'such that assignments appear as if the old device never existed
        'If a box exists in a list BoxList section but not in the BoxList as an ItemMac
        'then it is probably unauthorized to be in this list to being with.

        Dim Results As Boolean                      'What we send back to the caller
        Dim Sql As String
        Dim OldMacSafe, NewMacSafe As String

        Try
            Results = True
            Dim RecsChanged As Boolean = False      'Flag set when records are deleted
            ' Or evaluates both tests. If either MAC is empty or whitespace, the function returns
            ' False with no database access.
            If String.IsNullOrWhiteSpace(OldMac) Or String.IsNullOrWhiteSpace(NewMac) Then
                Results = False                     'Must have two mac addresses to do anything
            Else
                ' Both values are pasted into SQL literals, so they go through FixString first.
                ' BoxList_DeleteItems still receives the raw NewMac.
                OldMacSafe = FixString(OldMac)
                NewMacSafe = FixString(NewMac)

                ' Order matters. NewMac's own item rows are removed before OldMac rows are renamed
                ' to NewMac, because after step 2 the two sets can no longer be told apart. Each
                ' step runs only while Results is still True, and before step 4 only step 1 can
                ' set it False.
                Using DbC As Data.Common.DbCommand = GetDbCommand()     'Used for direct sql commands

                    '1. Delete all box rows with ItemMac = NewMac: they will be replaced with ones with OldMac
                    If Results Then
                        'Remove all references to NewMac as an ItemMac of another box (not a box itself)
                        Results = BoxList_DeleteItems(NewMac, RecsChanged)                      'True if nothing went wrong
                    End If

                    '2. Replace OldMac with NewMac where OldMac is an "ItemMac" 
                    If Results Then
                        Sql = "UPDATE BOXLIST SET ItemMac='" & NewMacSafe & "' WHERE (ItemMac='" & OldMacSafe & "')"
                        DbC.CommandText = Sql
                        ' Only steps 1 and 2 set RecsChanged.
                        If PerformCommand(DbC) > 0 Then RecsChanged = True
                    End If

                    '3. Replace OldMac with NewMac where OldMac is a "MacNum" 
                    If Results Then
                        ' This renames the box itself in rows where it owns the list. Its row
                        ' count is ignored, so this step alone never makes step 4 flag boxes.
                        Sql = "UPDATE BOXLIST SET MacNum='" & NewMacSafe & "' WHERE (MacNum='" & OldMacSafe & "')"
                        DbC.CommandText = Sql
                        PerformCommand(DbC)
                    End If

                    '4. Indicate that a sync is needed
                    If Results Then                     'BoxList_DeleteItems() was successful so far
                        If RecsChanged Then             'There were updates made in steps (1) or (2)
                            ' Steps 1 to 3 are already written by this point. A False here reports
                            ' that setting the flag failed, but it does not undo those steps.
                            If Not Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.BoxList) Then
                                Results = False         'Flag an error
                            End If
                        End If                          'We changed something
                    End If                              'BoxList_DeleteItems() was successful
                End Using                               'Dispose of the command
            End If                                      'Macs were present
        Catch ex As Exception
            ' Any exception returns False, and steps that already ran are not undone.
            Results = False                             'Flag errors
            Trace.WriteLine(ex.ToString)
        End Try
        Return Results
    End Function

    '  BoxList_Synchronize()
    '   2016-05-12: Changing flags from bool to enum (where applicable)
    Private Function BoxList_Synchronize(ByVal SingleMac As String) As Boolean
        'This function should only be called by Boxes_Synchronize or Box_Add or Boxes_Update...
        'It synchrononizes records in BoxLists based on records in Boxes
        'For boxes with multiple sources of values (NETWORK + BOXES)...
        '   SingleMac = A single mac address to synchornize...otherwise...
        '   SingleMac = "" Synchronize values for all boxes

        Dim Results As Boolean                          'What we send back to the caller
        Dim ListChanged As Boolean                      'Used during updates - to track whether rows in the [BOXLIST] datatable were changed
        Dim BoxChanged As Boolean                       'Used during updates - to see if a given item in the Boxes table was changed during the update
        Dim ValidItem As Boolean                        'Flag set when the current [BOXES] record can be processed
        Dim ItemChanged As Boolean                      'Flag set when the item already has a Global Device row in [BOXLIST]
        Dim IpChanged As Boolean                        'Flag set when the IP address of the current [BOXLIST] row changed
        Dim DataChanged As Boolean                      'Flag set when other fields of the current [BOXLIST] row changed
        Dim Sql As String                               'SQL Statement to find the records we need to update

        Dim RecNum As Integer                           'Used to index through records in a datatable
        Dim Rc As Integer                               'Used to index through lists

        'Variables retrieved from records during the loop < 
        Dim Mac1 As String                              'MacNum field for current BoxRecord
        Dim Mac2 As String                              'MacNum field for current BoxList record
        Dim IpAddr As String                            'IpAddress from a record in the BOXES table
        Dim ListIpAddr As String                        'IpAddr from a record in the BOXLIST table
        Dim IpAddrSrc As String                         'The source of the actual IP address of the device (from BoxRecord, NETWORK.EditIP, NETWORK.EditDHCP < lowest is top)
        Dim BoxName As String                           'Current value of the BoxName retrieved from a record in BOXES
        Dim DevType As Integer                          'Current value of the DevType from BOXES
        Dim OrigType As Integer                         'Device type required for features
        Dim Channels As Integer                         'Channel Count from BOXES
        Dim SoftMajor As Integer                        'Software Major Version fromn [BOXES]
        Dim SoftMinor As Integer                        'Softare Minor Version from [BOXES]

        Dim SoftVers As System.Version                  'Software version

        Dim Item As System.Data.DataRow                 'Used to access an individual record from the [BOXES] datatable
        Dim SrcItem As System.Data.DataRow              'Used to access an individual record from the [BOXSOURCE] datatable
        Dim BoxListItem As System.Data.DataRow          'Used to access an individual record in the [BOXLIST] datatable
        Dim BoxItems() As System.Data.DataRow           'Array of datarows found by a select on a datatable

        Dim MacList As List(Of String)
        Dim IpList As List(Of String)
        Dim MacChanged As List(Of String)
        Dim ChangeLimit As List(Of String)

        '*********************************************************************************
        '1. Declare all variables
        '*********************************************************************************
        Dim DT As DataTable                             'Temporary table reference for syncing [BOXES] and [BOXLIST]
        Dim DA As Data.Common.DbDataAdapter             'Data adapter for access to [BOXES] and [BOXLIST]
        Dim DB As Data.Common.DbCommandBuilder          'Command builder for [BOXES] and [BOXLIST]

        Dim DTB As DataTable                            'Data Table for the BOXES data
        Dim DAB As Data.Common.DbDataAdapter            'Data adapter for access to the [BOXES] datatable

        Try
            '*********************************************************************************
            '2. Initialize variables
            '*********************************************************************************
            Results = False
            ListChanged = False
            BoxChanged = False


            'CHANGED: 2016-05-24
            '3. Get the BOXES table
            'NOTES: Only BOXES rows with UpdateRequired=False are added to the lists
            Dim DTCB As DataTable
            Dim DACB As Data.Common.DbDataAdapter
            ' If either builder returns an empty string, nothing is read or written and the
            ' function returns False.
            Dim DevCond As String = DevConds_Build(New DevConditionParams(DevConditionTypes.BoxList))
            Dim StateCond As String = StateConds_Build("B", StateConditionTypes.StateForBoxListRec)
            '3-2. Was a condition built 
            If DevCond.Length > 0 And StateCond.Length > 0 Then
                '3-3. Build the Sql
                Sql = "SELECT MacNum, UpdateRequired, DevType, SoftwareMajor, SoftwareMinor, SoftwareBuild FROM BOXES WHERE (ScanState=" & ScanStates.StateLoaded & ") AND " & DevCond
#Region "Get the BOXES result set..."
                DTCB = New DataTable("BOXES")
                Using DTCB
                    DACB = GetDbDataAdapter(Sql)
                    Using DACB
                        '3-4. Read the Data
                        DACB.FillSchema(DTCB, SchemaType.Source)
                        DACB.Fill(DTCB)

                        '3-5. Are there any records to process
                        If DTCB.Rows.Count = 0 Then
                            'No Boxes rows, BoxList table should be empty
                            Sql = "DELETE FROM BOXLIST"
                            ' This runs whenever no BOXES row passes the step-3 filter, even when
                            ' SingleMac names one box. A single-box call can therefore still empty
                            ' the whole BOXLIST table.
                            PerformCommand(Sql)
                            Results = True
                        Else
                            '3-6. Setup the Mac, Ip Address and SoftVersion Lists
                            ChangeLimit = New List(Of String)       'MAC addresses we know we have updated (maximum size = # of devices with UpdateRequired = 0)
                            MacList = New List(Of String)           'List of MAC addresses for boxes with UpdateRequired=0
                            IpList = New List(Of String)            'List of IP addresses we will use for devices 
                            MacChanged = New List(Of String)        'MAC addresses of boxes that need UpdateRequired set
                            '3-7. Loop through the result set and collect mac addresses
                            For Each Item In DTCB.Rows              'Loop through each record
                                ' Boxes already marked UpdateRequired are left out of MacList and
                                ' IpList, so they are never flagged again below.
                                If Not Item("UpdateRequired") Then
                                    Mac2 = CStr(Item("MacNum"))     'Get the actual MacNum
                                    DevType = CInt(Item("DevType")) 'Get the specific device type
                                    SoftVers = Boxes_BuildSoftVers(Item)

                                    MacList.Add(Mac2)                   'Overall list of mac addresses with valid IP addresses (UpdateRequired = 0)
                                    ' IpList is the subset of MacList whose device type and
                                    ' software version support BoxListIP. This check uses the
                                    ' DevType column, not OrigType.
                                    If DEVINFO(DevType).BoxListIP.HasFeature(SoftVers) Then
                                        IpList.Add(Mac2)                'List of Mac addresses that can report IP
                                    End If
                                End If
                            Next
#End Region

                            '*********************************************************************************
                            '4. Get the BOXLIST collection
                            '*********************************************************************************
                            '4-1. Build the Sqll
                            Sql = "SELECT * FROM BOXLIST ORDER BY ItemMac, MacNum"

                            '4-2. Open the Result set
                            DT = New DataTable("BOXLIST")
                            ' The ORDER BY puts the 00-00-00-00-00-00 row of each ItemMac ahead of
                            ' that item's per-box rows in the loaded table, because no other MAC
                            ' in that format sorts lower.
                            Using DT
                                DA = GetDbDataAdapter(Sql)              'Data adapter for quick save and update
                                Using DA
                                    DA.FillSchema(DT, SchemaType.Source)
                                    DA.Fill(DT)

                                    '*********************************************************************************
                                    '5. Get the records from the BOXES with MacNum = SingleMac
                                    '*********************************************************************************
                                    '5-1. Build the Sql
                                    Sql = "SELECT B.MacNum, B.DevType, B.OrigType, B.BoxName, B.Channels, B.IPAddress, B.SoftwareMajor, B.SoftwareMinor, " &
                                            "N.EditDHCP, N.EditIP " &
                                          "FROM BOXES AS B LEFT OUTER JOIN NETWORK AS N ON B.MacNum=N.MacNum " &
                                          "WHERE " & StateCond
                                    ' An empty SingleMac syncs every box that matches StateCond.
                                    ' BOXLIST is loaded in full either way, and only rows whose
                                    ' ItemMac matches a processed box are touched.
                                    If Len(SingleMac) > 0 Then Sql = Sql & " AND (B.MacNum='" & FixString(SingleMac) & "')"

                                    '5-2. Open the Result Set
                                    DTB = New DataTable("BOXSOURCE")
                                    Using DTB
                                        DAB = GetDbDataAdapter(Sql)
                                        Using DAB

                                            '5-3. Fill the datatable
                                            DAB.FillSchema(DTB, SchemaType.Source)
                                            ' The NETWORK columns come from a LEFT OUTER JOIN, so
                                            ' a box with no NETWORK row gives NULL here.
                                            ' FillSchema copies the source NOT NULL rules, and
                                            ' Fill would reject those rows unless the rules are
                                            ' relaxed first.
                                            DTB.Columns("EditDHCP").AllowDBNull = True
                                            DTB.Columns("EditIP").AllowDBNull = True
                                            DAB.Fill(DTB)

                                            '*********************************************************************************
                                            '6. Look through the Boxes table records
                                            '*********************************************************************************
                                            If DTB.Rows.Count > 0 Then
                                                'Loop through each empty and update the corresponding entries in the BoxList
                                                For Each SrcItem In DTB.Rows                        'Check each record in the Boxes table
#Region "Recods in BOXES table"
                                                    '6-1. Initialize Item variables 
                                                    '   6-1-1. Start with fresh variables before using
                                                    ValidItem = True
                                                    Mac1 = CStr(SrcItem("MacNum"))
                                                    DevType = CInt(SrcItem("DevType"))
                                                    OrigType = CInt(SrcItem("OrigType"))

                                                    '   6-1-2. Does the record reference a valid device Mac Address
                                                    If String.IsNullOrWhiteSpace(Mac1) Then
                                                        '   6-1-3. Is the mac address valid or is it default
                                                        ValidItem = False                           'Don't process, data record is bad
                                                    Else
                                                        '   6-1-4. Is the Device Type a valid firmware device
                                                        If DEVINFO.IsValidDevice(DevType) Then
                                                            ' Only a known device type that needs firmware is
                                                            ' skipped. A type that IsValidDevice rejects is
                                                            ' still processed. This check uses DevType, not
                                                            ' OrigType.
                                                            If DEVINFO(DevType).NeedsFirmware Then
                                                                '   6-1-5. Skip adding/updating records with a box specific firmware type
                                                                ValidItem = False                   'Don't process device-specific firmware boxes
                                                            End If
                                                        End If
                                                    End If

                                                    '   6-1-6. Fill variables and do some conversions and manipulations
                                                    If ValidItem Then
                                                        '   6-1-7. Actually get some variables
                                                        BoxName = CStr(SrcItem("BoxName"))
                                                        Channels = CInt(SrcItem("Channels"))
                                                        IpAddr = CStr(SrcItem("IPAddress"))
                                                        SoftMajor = CInt(SrcItem("SoftwareMajor"))
                                                        SoftMinor = CInt(SrcItem("SoftwareMinor"))
                                                        '   6-1-8. Note that IpAddrSrc Should be set with the actual IP address value from the NETWORK Table
                                                        If IsDBNull(SrcItem("EditDHCP")) Or IsDBNull(SrcItem("EditIP")) Then
                                                            '   6-1-9. I'm don't't think this can occur, but script in here in case it does
                                                            IpAddrSrc = ""
                                                        Else
                                                            IpAddrSrc = CStr(If(CBool(SrcItem("EditDHCP")), "0.0.0.0", SrcItem("EditIP")))
                                                        End If
                                                        '   6-1-10. Use the device type required for features lookup
                                                        DevType = OrigType

#End Region
                                                        '*********************************************************************************
                                                        '7. Get the BOXLIST records with ItemMac = Item.MacNum
                                                        '*********************************************************************************
#Region "Recs in BOXLIST table"
                                                        '7-1. Declare and clear variables for the loop ...
                                                        BoxItems = Nothing                          'Clear the array of datarows
                                                        ' DevType now holds OrigType, so list rows are
                                                        ' compared and written using the original type.
                                                        ItemChanged = False                         'Flag set when a Global Device row was found
                                                        ' ChangeLimit is reset for each box, so it lists
                                                        ' only the ready boxes to flag because of this
                                                        ' item's rows.
                                                        ChangeLimit.Clear()                         'Used to limit updates for a max of 1 time per MAC address per call

                                                        '7-2. Build complex select to get the datarows in BoxList table
                                                        Sql = "ItemMac='" & FixString(Mac1) & "'"

                                                        '7-3. Search for items in the list with a Criteria
                                                        BoxItems = DT.Select(Sql)

                                                        '7-4.  Were there any items with BoxList.ItemMac = Boxes.MacNum?
                                                        If BoxItems.Length > 0 Then
                                                            '*********************************************************************************
                                                            '8. Loop through BoxList datarows with BoxList.ItemMac = Boxes.ItemMac
                                                            '*********************************************************************************
                                                            For RecNum = 0 To (BoxItems.Length - 1)     'For each record in source item
                                                                '8-1. Initialize the variables
                                                                IpChanged = False                   'Clear flag
                                                                DataChanged = False                 'Clear Flag

                                                                BoxListItem = BoxItems(RecNum)
                                                                Mac2 = CStr(BoxListItem("MacNum"))  'BoxList.MacNum
                                                                ListIpAddr = CStr(BoxListItem("IPAddr"))

                                                                '8-2. Check for changes in data fields (other than IP address)
                                                                If (BoxListItem("DevType") <> DevType) Or
                                                                    (BoxListItem("Channels") <> Channels) Or
                                                                    (BoxListItem("SoftwareMajor") <> SoftMajor) Or
                                                                    (BoxListItem("SoftwareMinor") <> SoftMinor) Or
                                                                    (StrComp(CStr(BoxListItem("BoxName")), BoxName) <> 0) Then
                                                                    DataChanged = True
                                                                End If

                                                                '8-3 Check for Changes to the IP Address field
                                                                If IpAddrSrc.Length > 0 Then
                                                                    'IpAddrSrc should always be filled with the lowest frequency source of an
                                                                    'IP address that a person can set: in this order...
                                                                    '   [NETWORK].EditIP            Lowest freq
                                                                    '   [NETWORK].EditDHCP + "0.0.0.0"
                                                                    '   [BOXES].IPAddress           Good idea, but will be updated from reads, not necessarily person entered
                                                                    '   [BoxList].IpAddr            Highest frequency
                                                                    If ListIpAddr <> IpAddrSrc Then
                                                                        ListIpAddr = IpAddrSrc
                                                                        IpChanged = True
                                                                    End If
                                                                Else
                                                                    ' With no NETWORK source, [BOXES].IPAddress is
                                                                    ' copied only over a list address that
                                                                    ' IsDefinedAddress accepts. Any other list address
                                                                    ' is left as it is.
                                                                    If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(ListIpAddr) And (ListIpAddr <> IpAddr) Then
                                                                        ListIpAddr = IpAddr
                                                                        IpChanged = True
                                                                    End If
                                                                End If

                                                                '8-4. Box changed - update all boxes that share it in the boxlist
                                                                If DataChanged Then
                                                                    ' The row with MacNum 00-00-00-00-00-00 is the
                                                                    ' Global Device row for this ItemMac, and it is the
                                                                    ' only one kept (see 8-5). A data change found on it
                                                                    ' replaces ChangeLimit with a copy of every ready
                                                                    ' box, which discards whatever earlier rows for this
                                                                    ' item added. A later per-box row with no change
                                                                    ' then takes its box back out of that copy.
                                                                    If Mac2 = "00-00-00-00-00-00" Then
                                                                        'Update all boxlist rows that map to "Global Device"
                                                                        'Change all items mapped to box.UnitMac to have the values of the Box exceptthe ItemMac
                                                                        ListChanged = True

                                                                        'Set up to update all other boxes with this ItemMac
                                                                        ChangeLimit = MacList.GetRange(0, MacList.Count)
                                                                        BoxListItem("BoxName") = BoxName
                                                                        BoxListItem("DevType") = DevType        'Devices with OrigTypes are forced to original unit for features
                                                                        BoxListItem("Channels") = Channels
                                                                        BoxListItem("SoftwareMajor") = SoftMajor
                                                                        BoxListItem("SoftwareMinor") = SoftMinor
                                                                        If IpChanged Then
                                                                            BoxListItem("IPAddr") = ListIpAddr
                                                                        End If
                                                                    ElseIf Not ChangeLimit.Contains(Mac2) Then
                                                                        '2016-05-16: could just use changes to items with Mac2 = 00-00-00-00-00-00 and Mac1 = Item(Mac1)
                                                                        ChangeLimit.Add(Mac2)
                                                                    End If
                                                                    'Endif Box changed
                                                                ElseIf IpChanged Then
                                                                    'Look for changes to IP address only
                                                                    'Change all items mapped to box.UnitMac to have the values of the Box exceptthe ItemMac
                                                                    If Mac2 = "00-00-00-00-00-00" Then
                                                                        'Update all boxlist rows that map to "Global Device"
                                                                        ListChanged = True

                                                                        'Set up to update all other boxes with this ItemMac
                                                                        ChangeLimit = IpList.GetRange(0, IpList.Count)
                                                                        ' An IP-only change flags just the ready boxes in
                                                                        ' IpList. A data change above flags all of MacList.
                                                                        BoxListItem("IPAddr") = ListIpAddr
                                                                    ElseIf IpList.Contains(Mac2) AndAlso Not ChangeLimit.Contains(Mac2) Then
                                                                        ' A per-box row whose IP differs counts only if that
                                                                        ' box is in IpList.
                                                                        ChangeLimit.Add(Mac2)
                                                                    End If

                                                                    'End If MAC = Global Device
                                                                ElseIf Mac2 <> "00-00-00-00-00-00" AndAlso ChangeLimit.Contains(Mac2) Then
                                                                    'Nothing changed: no update needed for this box
                                                                    ChangeLimit.Remove(Mac2)
                                                                End If      'Change checks

                                                                '8-5. Keep the Global Device row, delete all other rows for this item
                                                                If Mac2 = "00-00-00-00-00-00" Then
                                                                    ' Every non-global row for this ItemMac is deleted.
                                                                    ' After the save, each processed box keeps only its
                                                                    ' Global Device row.
                                                                    ItemChanged = True
                                                                Else
                                                                    'Delete the row from the current BoxList collection
                                                                    BoxListItem.Delete()
                                                                    ListChanged = True
                                                                End If
                                                            Next        'Each row in [BOXLIST] with [BOXLIST].ItemMac = [BOXES].Mac
                                                        End If      'If any Item list rows at all

                                                        '*********************************************************************************
                                                        '9. If item not found, add a boxitem to update
                                                        '*********************************************************************************
                                                        If Not ItemChanged Then
                                                            BoxListItem = DT.NewRow
                                                            BoxListItem("MacNum") = "00-00-00-00-00-00"
                                                            BoxListItem("ItemMac") = Mac1
                                                            BoxListItem("BoxName") = BoxName
                                                            BoxListItem("DevType") = DevType
                                                            BoxListItem("Channels") = Channels
                                                            BoxListItem("SoftwareMajor") = SoftMajor
                                                            BoxListItem("SoftwareMinor") = SoftMinor
                                                            ' Only the NETWORK-derived address is used here.
                                                            ' With no NETWORK row this is an empty string, not
                                                            ' [BOXES].IPAddress.
                                                            BoxListItem("IPAddr") = IpAddrSrc
                                                            DT.Rows.Add(BoxListItem)
                                                            ' A new Global Device row has to reach every ready
                                                            ' box, so all of MacList is flagged.
                                                            ChangeLimit = MacList.GetRange(0, MacList.Count)
                                                            ListChanged = True
                                                            'endif Add entry
                                                        End If

                                                        '*********************************************************************************
                                                        '9. Build ReadyToScan Box List for this Item
                                                        '*********************************************************************************
                                                        If ChangeLimit.Count > 0 Then
                                                            ' MacChanged only ever holds distinct members of
                                                            ' MacList. Once its count reaches MacList.Count,
                                                            ' every ready box is already flagged and the loop is
                                                            ' skipped.
                                                            If MacChanged.Count < MacList.Count Then
                                                                For Rc = 0 To (ChangeLimit.Count - 1)
                                                                    Mac2 = ChangeLimit.Item(Rc)
                                                                    'Update all non-ready-to-scan boxes that need to change
                                                                    If Not MacChanged.Contains(Mac2) AndAlso MacList.Contains(Mac2) Then
                                                                        ' ChangeLimit can hold MacNum values from per-box
                                                                        ' rows that are not ready boxes. The MacList check
                                                                        ' keeps those out, and the Contains check adds each
                                                                        ' MAC once.
                                                                        MacChanged.Add(Mac2)
                                                                    End If
                                                                Next
                                                            End If
                                                        End If
                                                    End If          'End valid mac address of box
#End Region         'Rows in BOXES table

                                                Next                'Recs in BOXES datatable
                                            End If

                                            '*********************************************************************************
                                            '10. Update the ready-to-scan flags...
                                            '*********************************************************************************
                                            If MacChanged.Count > 0 Then
                                                For Rc = 0 To (MacChanged.Count - 1)
                                                    '10-1. Initialize the variables
                                                    BoxItems = Nothing                          'Clear the array of datarows

                                                    '10-2. Build complex select to get the datarows in Boxes table
                                                    Sql = "MacNum='" & FixString(MacChanged.Item(Rc)) & "'"

                                                    '10-3. Search for items in the list with a Criteria
                                                    BoxItems = DTCB.Select(Sql)

                                                    '10-4.  Was the box found in the [BOXES] datatable?
                                                    If BoxItems.Length > 0 Then
                                                        ' Rows come from DTCB, the step-3 result. The flag
                                                        ' changes only in memory until step 11 saves it.
                                                        Item = BoxItems(0)
                                                        If Not Item("UpdateRequired") Then
                                                            Item("UpdateRequired") = True
                                                            BoxChanged = True
                                                        End If

                                                    End If
                                                Next            'For each MAC in list of files needing updates
                                            End If              'If any boxes need updates

                                            '*********************************************************************************
                                            ' 10. Delete and/or Update No Longer existent Boxes
                                            '*********************************************************************************
                                            If ListChanged Then
                                                ' Delete, insert and update commands are derived
                                                ' from the single-table SELECT * on BOXLIST, which
                                                ' needs a key column for the update and delete
                                                ' commands. Rows marked by Delete() and added by
                                                ' NewRow reach the database only here, so an
                                                ' exception before this point leaves BOXLIST
                                                ' unchanged.
                                                DB = GetDbCommandBuilder(DA)
                                                Using DB
                                                    DA.DeleteCommand = DB.GetDeleteCommand
                                                    DA.InsertCommand = DB.GetInsertCommand
                                                    DA.UpdateCommand = DB.GetUpdateCommand
                                                    PerformUpdate(DA, DT)
                                                End Using
                                            End If

                                            '*********************************************************************************
                                            ' 11. Update UpdateRequired flags in boxes table is needed
                                            '*********************************************************************************
                                            If BoxChanged Then
                                                ' This runs after the BOXLIST save, so if that save
                                                ' throws, no UpdateRequired flag is written. The
                                                ' update command is built from the step-3 SELECT, so
                                                ' only those BOXES columns are written.
                                                Using DB2 As Data.Common.DbCommandBuilder = GetDbCommandBuilder(DACB)     'Command Builder for [BOXES]
                                                    DACB.UpdateCommand = DB2.GetUpdateCommand
                                                    PerformUpdate(DACB, DTCB)
                                                End Using           ' End Dispose Of Command Builder For Boxes
                                            End If

                                            '*********************************************************************************
                                            '12. That's all we need to do
                                            '*********************************************************************************
                                            Results = True
                                        End Using
                                    End Using
                                End Using
                            End Using
                        End If
                        '3-8. Close Boxes result set

                    End Using                               'Dispose of the Data Adapter
                End Using                                   'Dispose of the Data Table
            End If

            '*********************************************************************************
            'Return Results
            BoxList_Synchronize = Results

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Results
        End Try
    End Function

#End Region

#Region "BoxList Manipulations"
    ''' <summary>
    ''' Returns True even when no rows match. It returns False only on an exception, and ListChanged
    ''' is then False.
    ''' </summary>
    Public Function BoxList_UpdateIPAddr(ByVal ItemMac As String, ByVal IPAddr As String, ByRef ListChanged As Boolean) As Boolean
        Try
            'Called by oBoxes.xxx to change the IP address of a BoxList
            ListChanged = False                 'Flag if any items were saved
            ' The IPAddr <> filter skips rows that already hold the address, so ListChanged is
            ' True only when a value really changes. Under SQL NULL rules, a row whose IPAddr is
            ' NULL does not match and is not updated.
            Dim SQL As String = "UPDATE BOXLIST SET IPAddr='" & FixString(IPAddr) & "' WHERE (ItemMac='" & FixString(ItemMac) & "') AND (IPAddr <> '" & FixString(IPAddr) & "')"

            'Rows affected will be the list of updated rows
            If PerformCommand(SQL) > 0 Then ListChanged = True

            'That's all we need to do
            Return True
        Catch ex As Exception
            ' Ignore Error Handler
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    Private Function BoxList_UpdateName(ByVal ItemMac As String, ByVal BoxName As String, ByRef ListChanged As Boolean) As Boolean
        Try
            'Called by oBoxes.xxx to change the name of a BoxList
            ListChanged = False                 'Flag if any items were saved
            ' Unlike BoxList_UpdateIPAddr, there is no filter on the current name. Rows that
            ' already hold BoxName are matched too and can set ListChanged.
            Dim SQL As String = "UPDATE BOXLIST SET BoxName='" & FixString(BoxName) & "' WHERE (ItemMac='" & FixString(ItemMac) & "')"

            'Rows affected will be the list of updated rows
            If PerformCommand(SQL) > 0 Then ListChanged = True

            'That's all we need to do
            Return True
        Catch ex As Exception
            ' Ignore Error Handler
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

#Region "BroadSubnets"
#Region "BroadSubnets (ADD, UPDATE, DELETE, GETRECS)"
    ''' <summary>
    ''' Appends rows only and never removes existing ones. A Nothing or empty list returns True
    ''' without touching the database. False means an exception occurred.
    ''' </summary>
    Public Function BroadSubnets_Add(ByVal BroadRecs As List(Of dbBroadSubnet)) As Boolean
        Dim Results As Boolean                      'Results we send back

        'SQL
        Dim Sql As String                           'Used for sql statement
        Dim Item As dbBroadSubnet                   'Item used to build new rows using the values in a given record as input

        'Datatable/Adapter/Command Builder
        Dim DT As Data.DataTable                    'Datatable for access to BROADSUBNETS table
        Dim DA As Data.Common.DbDataAdapter         'Adapter used as a pipeline to read/write data
        Dim DR As Data.DataRow                      'Row of data from table

        Try
            'Items to save...If no Items to save, return true....successful save
            If BroadRecs Is Nothing Then
                Results = True
            ElseIf BroadRecs.Count = 0 Then
                Results = True
            Else
                'ADD items...all items added to bottom of list
                'Select all members of the details table
                Sql = "SELECT * FROM BROADSUBNETS" & _
                      " WHERE 1=2"

                'Use an empty table for the new rows
                DT = New DataTable("BROADSUBNETS")              'Name of temporary table and table in database
                Using DT
                    DA = GetDbDataAdapter(Sql)                  'Get a database adapter
                    Using DA
                        ' WHERE 1=2 loads the schema with no rows, so every row added below is an
                        ' insert and only an insert command is needed.
                        DA.FillSchema(DT, SchemaType.Source)    'Fill the datatable structure
                        DA.Fill(DT)                             'Get the data from the database

                        'Add all new items
                        For Each Item In BroadRecs
                            DR = DT.NewRow
                            DR("MacNum") = Item.MacNum
                            DR("BroadAddr") = Item.BroadAddr
                            DR("SeqNum") = Item.SeqNum
                            DT.Rows.Add(DR)
                        Next
                        Using Bld As Data.Common.DbCommandBuilder = GetDbCommandBuilder(DA)            'Get command builder...cleans up after the class
                            DA.InsertCommand = Bld.GetInsertCommand
                            PerformUpdate(DA, DT)
                            Results = True
                        End Using                                 'Dispose of the DBCommandBuilder
                    End Using                                   'Dispose of the DataAdapter
                End Using                                       'Dispose of the DataTable
            End If

            Return Results
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Results
        End Try
    End Function
    Public Function BroadSubnets_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        'Purpose: Delete all broadcast subnets for a given device
        Dim Results As Boolean                              'What we send back to the caller

        Dim Sql As String                                   'Used for sql statement

        Try
            'Initialize variables
            RecsChanged = False

            Sql = "DELETE FROM BROADSUBNETS WHERE MacNum='" & FixString(MacNum) & "'"
            ' Zero rows deleted still returns True. RecsChanged tells the caller whether anything
            ' was removed.
            If PerformCommand(Sql) > 0 Then RecsChanged = True

            Results = True
        Catch ex As Exception
            Results = False
            Trace.WriteLine(ex.ToString)
        End Try
        Return Results

    End Function
    Public Function BroadSubnets_GetRecs(ByRef BroadRecs As List(Of dbBroadSubnet), ByVal MacNum As String) As Boolean
        'Output variables
        Dim Results As Boolean                              'Success/Failure we send back to the caller

        'SQL
        Dim Sql As String                                   'SQL we use to get data

        'Used for access to a datatable
        Dim DT As DataTable                                 'Local data table reference
        Dim DR As DataRow                                   'Temp data row
        Dim item As dbBroadSubnet                           'Temp Item

        Try
            'Initialize return values
            BroadRecs = New List(Of dbBroadSubnet)          'New list of items

            'Initialize variables
            Sql = "SELECT * FROM BROADSUBNETS" & _
                  " WHERE MacNum='" & FixString(MacNum) & "'" & _
                  " ORDER BY SeqNum, BroadAddr"     'Sort on bottom

            DT = FillDataTable("BROADSUBNETS", Sql)         'Get a dataTable
            Using DT
                For Each DR In DT.Rows
                    'Get all collection items
                    item = New dbBroadSubnet
                    ' MacNum is taken from the argument, not from the row, so it keeps the
                    ' caller's spelling.
                    item.MacNum = MacNum
                    item.BroadAddr = CStr(DR("BroadAddr"))
                    item.SeqNum = CStr(DR("SeqNum"))
                    BroadRecs.Add(item)
                Next
                Results = True 'Got Them all...or we at least got the right number
            End Using

            Return Results
        Catch ex As Exception
            Trace.WriteLine(ex.ToString) 'Log exception message to standard debug channels
            Return Results                                  'Something went wrong
        Finally
            ' This runs after the return value is fixed. On failure the caller's list is emptied,
            ' so it never holds only part of the rows.
            If Not Results Then BroadRecs.Clear()
        End Try
    End Function
#End Region
#End Region '    BroadSubnets

End Class
