' Keeps the CODELIST table in step with the per-box source tables (CHANNELS, INPUTS848, RELAYS848,
' CODEMISC, RELAYS) and collects the MACs of boxes that must be flagged for update.
' CodeList_Synchronize picks the item types to check. For each type it calls
' CodeList_SynchMissingItems, which deletes CODELIST rows whose source row is gone, and then
' CodeList_SynchFoundItems, which adds, corrects or deletes rows by comparing them with the
' current source rows. Both helpers get the running UpdateBoxes list by reference and hand back an
' extended copy only when they have saved changes, so the list grows across item types before it
' goes to Boxes_SetUpdateRequired. CodeList_UpdateDesc and CodeList_UpdateDialCode patch existing
' rows in place and copy dial codes to dependent rows, and CodeMisc_Add inserts CODEMISC source
' rows that the azan item types read from.
Imports Nortavio.Common
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceCollection
Imports VoipDeviceInfo.DeviceDetails
Imports VoipDeviceInfo.DeviceEnums
Imports System.Data.SQLite
Imports System.Data.Common
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports Utility = Nortavio.Common.Support.UtilityLoc

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Box Code List Maintenance"
    ''' <summary>
    ''' Returns False if a lookup or helper fails, but still works through the remaining item types,
    ''' so a partial sync can already have written changes; ListChanged and UpdateBoxes report what
    ''' was saved. An empty SingleMac checks every qualifying box, otherwise only that MAC's items
    ''' are compared, and an empty or Nothing SyncItems selects every item type.
    ''' </summary>
    Public Function CodeList_Synchronize(ByVal SingleMac As String, ByVal SyncItems As HashSet(Of CodeListItemTypes), ByRef UpdateBoxes As List(Of String), ByRef ListChanged As Boolean) As Boolean
        '================================================================================
        'determines if rebuilding the code list is necessary
        '================================================================================
        Dim RetVal As Boolean
        Dim IsPresent As Boolean
        Try
            RetVal = True
            ListChanged = False
            UpdateBoxes = New List(Of String)
            If SyncItems Is Nothing Then SyncItems = New HashSet(Of CodeListItemTypes)
            ' SyncItems is the caller's own set object, so the related types added here also
            ' appear in the caller's set. Input848 and Relay848 follow Channel because their dial
            ' codes come from the box's channel 0 row, and RelayTimer follows AzanConfig because
            ' its dial code comes from the AzanConfig item at index 0.
            If SyncItems.Contains(CodeListItemTypes.Channel) Then 'also check related items
                SyncItems.Add(CodeListItemTypes.Input848) 'voip inputs and relays
                SyncItems.Add(CodeListItemTypes.Relay848)
            End If
            If SyncItems.Contains(CodeListItemTypes.AzanConfig) Then 'also check related items
                SyncItems.Add(CodeListItemTypes.RelayTimer)
            End If
            'check if a new item needs to be added
            Dim sc As New BoxConditions  'must have dialcodes downloaded
            ' Only boxes in the loaded scan state that meet the code-list device condition count;
            ' when none qualify, the whole code list is deleted instead of synchronized.
            sc.UseScanState = True
            sc.ScanState = ScanStates.StateLoaded
            sc.DevCondition = DevConditionTypes.CodeList
            Dim Boxes As List(Of dbBox) = Nothing
            ' A failed box query returns False with nothing written and UpdateBoxes left empty.
            If Not Boxes_GetAll(Boxes, sc) Then
                RetVal = False
            Else
                Dim Box As dbBox = Nothing
                If Boxes.Count = 0 Then
                    'if there are no applicable boxes delete everything
                    If Not CodeList_DeleteAll() Then
                        RetVal = False
                    End If
                Else
                    'get mac's not scheduled for update and check if any new CODELIST records need to be added
                    Dim AvailBoxes As New List(Of String)
                    ' AvailBoxes holds the MACs not already flagged for update; the helpers only
                    ' ever queue MACs taken from this list, so boxes already pending are not
                    ' queued again.
                    For Each Box In Boxes
                        If Not Box.UpdateRequired Then AvailBoxes.Add(Box.MacNum)
                    Next

                    Dim dtDevTypes As Dictionary(Of Integer, dbDevType) = Nothing
                    If Not DevTypes_GetAll(dtDevTypes) Then
                        RetVal = False
                    Else
                        ' Every CodeListItemTypes value is visited; values not handled by the
                        ' Select Case below keep Success False and are skipped.
                        Dim VoipTypes As Array = System.Enum.GetValues(GetType(CodeListItemTypes))
                        If VoipTypes.Length = 0 Then
                            RetVal = False
                        Else
                            'verify caller input against box dev type for applicability
                            Dim DevType As Integer
                            Dim AllowFeature As Boolean = True
                            Dim Use848 As Boolean = True
                            ' The feature flags narrow the item types only when a single MAC is
                            ' given; for a full sync, or when that MAC's device type is negative
                            ' or not in the device type table, both flags stay True and every type
                            ' is allowed.
                            If Len(SingleMac) > 0 Then
                                DevType = Boxes_GetDeviceType(SingleMac)
                                If DevType >= 0 AndAlso dtDevTypes.ContainsKey(DevType) = True Then
                                    If DEVINFO(DevType).Use848Values = False Then Use848 = False
                                    If Not DEVINFO(DevType).IODialCode.FeaturePossible Then AllowFeature = False
                                End If
                            End If
                            Dim ItemType As CodeListItemTypes
                            Dim Success As Boolean
                            For Each ItemType In VoipTypes
                                Success = False
                                ' The Or is evaluated in full, and an empty set selects every
                                ' type. Example: SyncItems {AzanConfig} expands to {AzanConfig,
                                ' RelayTimer}; for a single MAC whose IODialCode feature is not
                                ' possible both get Success False, so nothing is checked.
                                If SyncItems.Count = 0 Or SyncItems.Contains(ItemType) Then
                                    'determine applicable item types based on caller input
                                    Select Case ItemType
                                        Case CodeListItemTypes.Channel
                                            Success = True
                                        Case CodeListItemTypes.AzanModes
                                            Success = True
                                        Case CodeListItemTypes.Input848, CodeListItemTypes.Relay848
                                            Success = Use848
                                        Case CodeListItemTypes.AzanConfig
                                            Success = AllowFeature
                                        Case CodeListItemTypes.RelayTimer
                                            Success = AllowFeature
                                    End Select
                                End If
                                If Success = True Then
                                    ' Missing rows are removed first, then the remaining rows are
                                    ' compared with the source. UpdateBoxes is passed by reference
                                    ' to both calls, so MACs queued by the first seed the second
                                    ' and carry over into later item types; IsPresent takes each
                                    ' helper's own changed flag.
                                    If Not CodeList_SynchMissingItems(SingleMac, ItemType, AvailBoxes, UpdateBoxes, IsPresent) Then
                                        RetVal = False
                                    ElseIf IsPresent Then
                                        ListChanged = True
                                    End If

                                    If Not CodeList_SynchFoundItems(SingleMac, ItemType, dtDevTypes, AvailBoxes, UpdateBoxes, IsPresent) Then
                                        RetVal = False
                                    ElseIf IsPresent Then
                                        ListChanged = True
                                    End If
                                End If
                            Next

                            ' Boxes are flagged only when something was saved; otherwise the
                            ' collected MACs are dropped so the caller receives an empty list.
                            If ListChanged Then
                                If Not Boxes_SetUpdateRequired(True, UpdateBoxes) Then
                                    RetVal = False
                                End If
                            Else
                                UpdateBoxes.Clear()
                            End If
                        End If 'If VoipTypes.Length = 0
                    End If 'If Not DevTypes_GetAll(dtDevTypes) Then
                End If
            End If
            Return RetVal
        Catch ex As Exception
            RetVal = False
            ' The exception text goes to the trace output, and the ByRef results keep whatever
            ' values they had reached before the failure.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Compares the source rows of one item type with the CODELIST rows of that type. Rows for
    ''' items whose source dial code is empty are deleted, the zero-MacNum row of each item is
    ''' created or updated to the source's device type, dial code and description, and rows with any
    ''' other MacNum are deleted. ListChanged becomes True only when these changes are saved, and
    ''' then UpdateBoxes is replaced by the extended list.
    ''' </summary>
    Private Function CodeList_SynchFoundItems(ByVal SingleMac As String, ByVal ItemType As CodeListItemTypes, ByVal DevTypes As Dictionary(Of Integer, dbDevType), ByVal AvailBoxes As List(Of String), ByRef UpdateBoxes As List(Of String), ByRef ListChanged As Boolean) As Boolean
        '================================================================================
        'determines if rebuilding the code list is necessary
        '================================================================================
        Dim RetVal As Boolean
        Try
            RetVal = True
            Dim sCmd As String
            Dim DevMac, ItemMac As String
            Dim ItemIndex As Integer
            Dim DevType As Integer
            Dim DialCode As String
            Dim Descrip As String
            Dim FoundOne As Boolean
            Dim ListIsChanged As Boolean
            Dim BoxFound As Boolean
            Dim MissingBoxes As Boolean
            Dim drCheck As DataRow
            Dim drFind As DataRow
            Dim drFound() As DataRow
            Dim AvailArray As List(Of String)
            Dim UpdateArray As List(Of String)

            ListChanged = False
            ListIsChanged = False
            MissingBoxes = False

            ' Returns False without touching anything when DevTypes is Nothing; the same happens
            ' below for item types with no source query.
            If DevTypes Is Nothing Then Return False

            'always check for missing items to prevent anything from being erased
            Select Case ItemType
                Case CodeListItemTypes.Channel  'voip channels
                    sCmd = "SELECT A.MacNum, A.Channel AS ItemIndex, A.dialcode, A.Description, B.DevType FROM CHANNELS AS A " & _
                           "INNER JOIN BOXES AS B ON A.MacNum=B.MacNum "
                    If Len(SingleMac) > 0 Then sCmd &= "WHERE (A.MacNum='" & FixString(SingleMac) & "') "
                    sCmd &= "ORDER BY A.MacNum, A.Channel"
                Case CodeListItemTypes.Input848  'voip inputs on v848/v848R/v880
                    ' Inputs take the dial code of their box's channel 0; the left join keeps
                    ' inputs whose box has no channel rows at all, and those get a null dialcode.
                    sCmd = "SELECT A.MacNum, A.InputNum AS ItemIndex, C.dialcode, A.Description, B.DevType " & _
                           "FROM (INPUTS848 AS A INNER JOIN BOXES AS B ON A.MacNum=B.MacNum) " & _
                           "LEFT OUTER JOIN CHANNELS AS C ON A.MacNum=C.MacNum " & _
                           "WHERE ((C.Channel=0) OR (C.Channel IS Null)) "
                    If Len(SingleMac) > 0 Then sCmd &= "AND (A.MacNum='" & FixString(SingleMac) & "') "
                    sCmd &= "ORDER BY A.MacNum, A.InputNum"
                Case CodeListItemTypes.Relay848  'voip relays on v848/v848R/v880
                    sCmd = "SELECT A.MacNum, A.RelayNum AS ItemIndex, C.dialcode, A.Description, B.DevType " & _
                           "FROM (RELAYS848 AS A INNER JOIN BOXES AS B ON A.MacNum=B.MacNum) " & _
                           "LEFT OUTER JOIN CHANNELS AS C ON A.MacNum=C.MacNum " & _
                           "WHERE ((C.Channel=0) OR (C.Channel IS Null)) "
                    If Len(SingleMac) > 0 Then sCmd &= "AND (A.MacNum='" & FixString(SingleMac) & "') "
                    sCmd &= "ORDER BY A.MacNum, A.RelayNum"
                Case CodeListItemTypes.AzanModes, CodeListItemTypes.AzanConfig
                    ' Both azan types share CODEMISC and are told apart by ItemType, which is
                    ' written into the SQL as its integer value.
                    sCmd = "SELECT A.MacNum, A.ItemIndex, A.DialCode, A.Description, B.DevType " & _
                           "FROM CODEMISC AS A INNER JOIN BOXES AS B ON A.MacNum=B.MacNum " & _
                           "WHERE (A.ItemType=" & ItemType & ") "
                    If Len(SingleMac) > 0 Then sCmd &= "AND (A.MacNum='" & FixString(SingleMac) & "') "
                    sCmd &= "ORDER BY A.MacNum, A.ItemIndex"
                Case CodeListItemTypes.RelayTimer
                    ' A relay timer's dial code is the one stored for the box's AzanConfig item at
                    ' index 0, so it changes with that setting; the subquery gives null when the
                    ' box has no such row.
                    sCmd = "SELECT A.MacNum, A.RelayNum AS ItemIndex, A.Description, B.DevType, " & _
                           "(SELECT C.DialCode FROM CODEMISC AS C " & _
                           "WHERE (C.MacNum=A.MacNum) AND (C.ItemIndex=0) AND (C.ItemType=" & CodeListItemTypes.AzanConfig & ")) AS DialCode " & _
                           "FROM RELAYS AS A INNER JOIN BOXES AS B ON A.MacNum=B.MacNum "
                    If Len(SingleMac) > 0 Then sCmd &= "WHERE (A.MacNum='" & FixString(SingleMac) & "') "
                    sCmd &= "ORDER BY A.MacNum, A.RelayNum"
                Case Else
                    'not supported
                    sCmd = ""
            End Select
            If Len(sCmd) = 0 Then Return False

            'get all applicable values from BOXES/TABLE/CODEMISC
            Using dtSrc As New DataTable("CODESOURCE")
                Using da As DbDataAdapter = GetDbDataAdapter(sCmd)
                    da.FillSchema(dtSrc, SchemaType.Source)
                    ' FillSchema can mark the column as not nullable from its source, while the
                    ' left join and the subquery can return null dial codes, so the column is
                    ' relaxed before Fill so those rows can load.
                    dtSrc.Columns("dialcode").AllowDBNull = True
                    da.Fill(dtSrc)

                    'proceed if any found or not
                    If dtSrc.Rows.Count > 0 Then
                        'get current items from the database
                        sCmd = "SELECT * FROM CODELIST WHERE (ItemType=" & ItemType & ") "
                        If Len(SingleMac) > 0 Then sCmd &= "AND (ItemMac='" & FixString(SingleMac) & "') "
                        sCmd &= "ORDER BY ItemMac, ItemIndex, MacNum"
                        Using dt As New DataTable("CODELIST")
                            Using da2 As DbDataAdapter = GetDbDataAdapter(sCmd)
                                da2.FillSchema(dt, SchemaType.Source)
                                da2.Fill(dt)

                                AvailArray = New List(Of String)
                                If AvailBoxes Is Nothing Then AvailBoxes = New List(Of String)
                                If UpdateBoxes Is Nothing Then
                                    UpdateArray = New List(Of String)
                                Else
                                    ' Works on a copy so the caller's list is replaced only when
                                    ' the changes are saved.
                                    UpdateArray = UpdateBoxes.GetRange(0, UpdateBoxes.Count)
                                End If
                                ' MissingBoxes is only a count test: True while fewer MACs are
                                ' queued than there are available boxes; while it is False the
                                ' per-box bookkeeping below is skipped.
                                If AvailBoxes.Count > 0 AndAlso UpdateArray.Count < AvailBoxes.Count Then MissingBoxes = True
                                'check for new items in SOURCE - will turn up empty if none
                                For Each drCheck In dtSrc.Rows
                                    BoxFound = False
                                    DevMac = CType(drCheck("MacNum"), String)
                                    ItemIndex = CType(drCheck("ItemIndex"), Integer)
                                    DevType = CType(drCheck("DevType"), Integer)
                                    Descrip = CType(drCheck("Description"), String)
                                    ' A null dial code is read as empty, and an empty dial code
                                    ' below means the item is turned off.
                                    DialCode = If(IsDBNull(drCheck("dialcode")), "", Trim(CType(drCheck("dialcode"), String)))
                                    'build flags
                                    If DevMac.Length > 0 AndAlso (Not DEVINFO(DevType).ExcludeFromCodeList And DEVINFO(DevType).NeedsFirmware = False) Then
                                        DevType = DevTypes_FindParentType(DevType, DevTypes, False)
                                        If Not DEVINFO(DevType).ExcludeFromCodeList Then
                                            drFound = Nothing
                                            AvailArray.Clear()
                                            ' Matches on ItemMac and ItemIndex; one item can have
                                            ' several CODELIST rows that differ in MacNum.
                                            sCmd = "(ItemMac='" & FixString(DevMac) & "') AND (ItemIndex=" & ItemIndex & ")"
                                            drFound = dt.Select(sCmd)
                                            If drFound.Length > 0 Then
                                                For Each drFind In drFound
                                                    FoundOne = True
                                                    ' ItemMac takes the row's MacNum column here, and it
                                                    ' is read before any Delete because a deleted
                                                    ' DataRow's current values can no longer be read.
                                                    ItemMac = CType(drFind("MacNum"), String)
                                                    ' An empty source dial code deletes every CODELIST
                                                    ' row of the item, whatever its MacNum, and no new
                                                    ' row is added for it.
                                                    If DialCode.Length = 0 Then
                                                        'remove existing list item for channels that are turned off
                                                        drFind.Delete()
                                                        ListIsChanged = True
                                                        FoundOne = False
                                                    Else
                                                        'check the box assignment, and dialcode matches the source
                                                        If drFind("DevType") <> DevType Or drFind("DialCode") <> DialCode Or _
                                                            StrComp(CType(drFind("Description"), String), Descrip) <> 0 Then

                                                            FoundOne = False
                                                            ' Only the zero-MacNum row is corrected in place; a
                                                            ' differing row with another MacNum is handled by
                                                            ' the delete below.
                                                            If ItemMac = "00-00-00-00-00-00" Then
                                                                'make changes if previously found
                                                                ListIsChanged = True
                                                                'init only if not already applied by MACRO PROCESS
                                                                drFind("DevType") = DevType
                                                                drFind("DialCode") = DialCode
                                                                drFind("Description") = Descrip
                                                            End If
                                                        End If
                                                        'now the dialcode/description are good, just the box assignment remains
                                                        If ItemMac = "00-00-00-00-00-00" Then
                                                            BoxFound = True
                                                        Else
                                                            'temporary condition - quite probable on OLD VERSION - first scan gathers old data, 
                                                            '...must delete any existing records and add new ones, then rescan for dialcodes
                                                            drFind.Delete()
                                                            ListIsChanged = True
                                                        End If
                                                    End If  'If DialCode.Length = 0 Then...Else
                                                    'updates to make if applicable, even if already good
                                                    If MissingBoxes Then
                                                        If ItemMac = "00-00-00-00-00-00" Then
                                                            If Not FoundOne Then
                                                                'combined with "Found" value, rebuilds to handle 875 dialcode situation
                                                                AvailArray = AvailBoxes.GetRange(0, AvailBoxes.Count)
                                                            End If
                                                        Else
                                                            If FoundOne Then
                                                                'if found and good, no need to update box
                                                                If AvailArray.Contains(ItemMac) Then AvailArray.Remove(ItemMac)
                                                            Else
                                                                If Not AvailArray.Contains(ItemMac) Then
                                                                    AvailArray.Add(ItemMac)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                            End If  'If drFound.Length > 0 Then...

                                            ' A new zero-MacNum row is added when the item has a
                                            ' dial code but no such row, either because no rows
                                            ' existed or because only rows with other MacNums were
                                            ' found and deleted.
                                            If Not BoxFound AndAlso DialCode.Length > 0 Then
                                                'add a row for the applicable source record
                                                ListIsChanged = True
                                                drFind = dt.NewRow
                                                drFind("MacNum") = "00-00-00-00-00-00"
                                                drFind("ItemMac") = DevMac
                                                drFind("ItemIndex") = ItemIndex
                                                drFind("ItemType") = ItemType
                                                drFind("DevType") = DevType
                                                drFind("DialCode") = DialCode
                                                drFind("Description") = Descrip
                                                dt.Rows.Add(drFind)
                                                If MissingBoxes Then
                                                    'combined with "not Found" value, rebuilds to handle 875 dialcode situation
                                                    AvailArray = AvailBoxes.GetRange(0, AvailBoxes.Count)
                                                End If
                                            End If

                                            ' Queued MACs are merged into UpdateArray without
                                            ' duplicates, and only while they are still in
                                            ' AvailBoxes.
                                            If MissingBoxes AndAlso AvailArray.Count > 0 Then
                                                For Each ItemMac In AvailArray
                                                    If Not UpdateArray.Contains(ItemMac) AndAlso AvailBoxes.Contains(ItemMac) Then
                                                        UpdateArray.Add(ItemMac)
                                                    End If
                                                Next
                                                ' Example: AvailBoxes {A,B,C} and UpdateBoxes {A}
                                                ' start MissingBoxes True since 1 < 3; adding a new
                                                ' row queues A, B and C, UpdateArray becomes
                                                ' {A,B,C}, 3 >= 3, and later source rows skip the
                                                ' box bookkeeping.
                                                If UpdateArray.Count >= AvailBoxes.Count Then
                                                    MissingBoxes = False
                                                End If
                                            End If
                                        End If 'If Not DEVINFO(DevType).Exclude...
                                    End If 'If (DevMac.Length > 0) AndAlso (DEVINFO(DevType).Exclude...
                                Next  'For Each drCheck in dtSrc.Rows

                                ' Nothing is saved, and UpdateBoxes keeps its passed-in value,
                                ' unless at least one row was added, changed or deleted; the
                                ' command builder derives the insert, update and delete commands
                                ' from the CODELIST select.
                                If ListIsChanged = True Then
                                    Using cb As DbCommandBuilder = GetDbCommandBuilder(da2)
                                        da2.InsertCommand = cb.GetInsertCommand
                                        da2.UpdateCommand = cb.GetUpdateCommand
                                        da2.DeleteCommand = cb.GetDeleteCommand
                                        PerformUpdate(da2, dt)
                                        ListChanged = True
                                        UpdateBoxes = UpdateArray.GetRange(0, UpdateArray.Count)
                                    End Using
                                End If
                            End Using
                        End Using 'CODELIST
                    End If 'If dtSrc.Rows.Count > 0
                End Using 'dbDataAdapter
            End Using 'CODESOURCE

            Return RetVal
        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes CODELIST rows of one item type that have no matching row left in their source table,
    ''' but only for boxes in the loaded scan state, and queues boxes for update from the deleted
    ''' rows' MacNum values. Returns False for item types with no source table, and sets ListChanged
    ''' True only when at least one row was deleted.
    ''' </summary>
    Private Function CodeList_SynchMissingItems(ByVal SingleMac As String, ByVal ItemType As CodeListItemTypes, ByVal AvailBoxes As List(Of String), ByRef UpdateBoxes As List(Of String), ByRef ListChanged As Boolean) As Boolean
        '================================================================================
        'determines if rebuilding the code list is necessary
        '================================================================================
        Dim RetVal As Boolean
        Try
            RetVal = True
            Dim sCmd As String
            Dim DevMac As String
            Dim UpdateArray As List(Of String)

            ListChanged = False
            Dim MissingBoxes As Boolean = False
            Dim ListName As String = ""
            Dim ItemKey As String = ""
            Dim ItemType2 As String = ""

            'check for missing items
            Select Case ItemType
                Case CodeListItemTypes.Channel  'voip channels
                    ListName = "CHANNELS"
                    ItemKey = "Channel"
                Case CodeListItemTypes.Input848  'voip inputs on v848/v848R/v880
                    ListName = "INPUTS848"
                    ItemKey = "InputNum"
                Case CodeListItemTypes.Relay848     'voip relays on v848/v848R/v880
                    ListName = "RELAYS848"
                    ItemKey = "RelayNum"
                Case CodeListItemTypes.AzanModes, CodeListItemTypes.AzanConfig
                    ListName = "CODEMISC"
                    ItemKey = "ItemIndex"
                    ItemType2 = "ItemType"
                Case CodeListItemTypes.RelayTimer
                    ListName = "RELAYS"
                    ItemKey = "RelayNum"
                Case Else
                    'not supported
            End Select
            If ListName.Length = 0 Or ItemKey.Length = 0 Then Return False

            'not scheduled, but their were items in CODELIST that are no longer available or missing
            sCmd = "SELECT A.* FROM CODELIST AS A WHERE (A.ItemType=" & ItemType & ") " & _
                   "AND (EXISTS (SELECT B.MacNum FROM BOXES AS B WHERE (B.MacNum=A.ItemMac) AND (B.ScanState=" & CInt(ScanStates.StateLoaded) & "))) " & _
                   "AND (NOT EXISTS (SELECT C.MacNum FROM " & ListName & " AS C " & _
                   "WHERE (C.MacNum=A.ItemMac) AND (C." & ItemKey & "=A.ItemIndex)"
            If Len(ItemType2) > 0 Then sCmd &= " AND (C." & ItemType2 & "=" & ItemType & ")"
            sCmd &= ")) "
            If Len(SingleMac) > 0 Then sCmd &= "AND (A.ItemMac='" & FixString(SingleMac) & "') "
            sCmd &= "ORDER BY A.ItemMac, A.ItemIndex, A.MacNum"

            Using dt2 As New DataTable("CODELIST")
                Using da2 As DbDataAdapter = GetDbDataAdapter(sCmd)
                    da2.FillSchema(dt2, SchemaType.Source)
                    da2.Fill(dt2)
                    If dt2.Rows.Count > 0 Then
                        If AvailBoxes Is Nothing Then AvailBoxes = New List(Of String)
                        If UpdateBoxes Is Nothing Then
                            UpdateArray = New List(Of String)
                        Else
                            UpdateArray = UpdateBoxes.GetRange(0, UpdateBoxes.Count)
                        End If
                        ' Same count test as in CodeList_SynchFoundItems: bookkeeping runs only
                        ' while fewer MACs are queued than boxes are available.
                        If AvailBoxes.Count > 0 AndAlso UpdateArray.Count < AvailBoxes.Count Then MissingBoxes = True
                        For Each dr2 As DataRow In dt2.Rows
                            ' MacNum is read before Delete because a deleted row's values can no
                            ' longer be read; every selected row is deleted, whether or not the
                            ' bookkeeping runs.
                            DevMac = dr2("MacNum")
                            'don't bother adding any codes that aren't a product of active boxes
                            dr2.Delete()
                            If MissingBoxes Then
                                ' A deleted zero-MacNum row queues every available box at once and
                                ' ends the bookkeeping. Example: AvailBoxes {A,B}, UpdateBoxes
                                ' empty, deleted rows with MacNum B and then the zero MacNum: B is
                                ' queued first (1 < 2), then the list becomes {A,B}.
                                If DevMac = "00-00-00-00-00-00" Then
                                    'rebuild to handle 875 dialcode situation
                                    UpdateArray = AvailBoxes.GetRange(0, AvailBoxes.Count)
                                    MissingBoxes = False
                                ElseIf Not UpdateArray.Contains(DevMac) AndAlso AvailBoxes.Contains(DevMac) Then
                                    UpdateArray.Add(DevMac)
                                    'exit this section if necessary
                                    If UpdateArray.Count >= AvailBoxes.Count Then MissingBoxes = False
                                End If
                            End If
                        Next

                        'set update flag only when necessary to avoid excessive downloads
                        Using cb As DbCommandBuilder = GetDbCommandBuilder(da2)
                            ' Only a delete command is needed because this method never adds or
                            ' changes rows.
                            da2.DeleteCommand = cb.GetDeleteCommand
                            PerformUpdate(da2, dt2)
                            ListChanged = True
                            UpdateBoxes = UpdateArray.GetRange(0, UpdateArray.Count)
                        End Using
                    End If
                End Using
            End Using
            Return RetVal
        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Rewrites the description on every CODELIST row of the item, across all MacNums, when the
    ''' case-sensitive StrComp finds a difference. Returns True even if no row matched, and
    ''' ListChanged reports whether any row was updated.
    ''' </summary>
    Public Function CodeList_UpdateDesc(ByVal ItemMac As String, ByVal ItemIndex As Integer, ByVal ItemType As Integer, ByVal NewDesc As String, ByVal OldDesc As String, ByRef ListChanged As Boolean) As Boolean
        'only change for this item, if needed
        Try
            ListChanged = False
            If StrComp(NewDesc, OldDesc) <> 0 Then
                Dim sCmd As String = "UPDATE CODELIST SET Description='" & FixString(NewDesc) & "' " & _
                                     "WHERE (ItemMac='" & FixString(ItemMac) & "') AND (ItemIndex=" & ItemIndex & ") AND (ItemType=" & ItemType & ")"
                If PerformCommand(sCmd) > 0 Then ListChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sets a new dial code on the item's CODELIST rows and copies it to the rows that take their
    ''' dial code from this item.
    ''' </summary>
    Public Function CodeList_UpdateDialCode(ByVal ItemMac As String, ByVal ItemIndex As Integer, ByVal ItemType As Integer, ByVal DevType As Integer, ByVal NewCode As String, ByVal OldCode As String, ByRef ListChanged As Boolean) As Boolean
        'update code list after code processor nibble is turned off
        Try
            Dim sCmd As String
            ListChanged = False
            ' An unchanged or empty NewCode does nothing and still returns True, so a dial code is
            ' never cleared here; rows of turned-off items are removed by CodeList_Synchronize.
            If OldCode <> NewCode And Len(NewCode) > 0 Then
                'set this code's dialcode
                sCmd = "UPDATE CODELIST SET DialCode='" & FixString(NewCode) & "' " & _
                       "WHERE (ItemMac='" & FixString(ItemMac) & "') AND (ItemIndex=" & ItemIndex & ") " & _
                       "AND (ItemType=" & ItemType & ")"
                If PerformCommand(sCmd) > 0 Then ListChanged = True

                'update inputs/relays if item is a voip channel (zone 1 of an 848)
                If ItemIndex = 0 And ItemType = CodeListItemTypes.Channel AndAlso DEVINFO(DevType).Use848Values = True Then
                    sCmd = "UPDATE CODELIST SET DialCode='" & FixString(NewCode) & "' " & _
                           "WHERE (ItemMac='" & FixString(ItemMac) & "') AND ((ItemType=" & CodeListItemTypes.Input848 & ") " & _
                           "OR (ItemType=" & CodeListItemTypes.Relay848 & "))"
                    If PerformCommand(sCmd) > 0 Then ListChanged = True
                End If

                'update relay dialcodes if AZAN Enable changes state
                If ItemIndex = 0 And ItemType = CodeListItemTypes.AzanConfig Then
                    ' AzanConfig index 0 supplies the RelayTimer dial code, as in the subquery
                    ' that builds those rows, so all of the box's relay timer rows take the new
                    ' code.
                    sCmd = "UPDATE CODELIST SET DialCode='" & FixString(NewCode) & "' " & _
                           "WHERE (ItemMac='" & FixString(ItemMac) & "') AND (ItemType=" & CodeListItemTypes.RelayTimer & ")"
                    If PerformCommand(sCmd) > 0 Then ListChanged = True
                End If
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Inserts one CODEMISC row per record in a single adapter update; a Nothing or empty list does
    ''' no database work and returns True.
    ''' </summary>
    Public Function CodeMisc_Add(ByVal Recs As List(Of dbCodeMisc)) As Boolean
        'adds CODEMISC records that are applicable to the CODELIST
        Try
            Dim RetVal As Boolean = True
            Dim sCmd As String
            If Recs IsNot Nothing AndAlso Recs.Count > 0 Then
                ' The always-false condition returns no rows, which gives an empty table with the
                ' CODEMISC schema for the new rows.
                sCmd = "SELECT * FROM CODEMISC WHERE 1=2"
                Using dt As New DataTable("CODEMISC")
                    Using da As DbDataAdapter = GetDbDataAdapter(sCmd)
                        da.FillSchema(dt, SchemaType.Source)
                        da.Fill(dt)

                        Dim dr As DataRow
                        For Each Rec As dbCodeMisc In Recs
                            dr = dt.NewRow
                            dr("MacNum") = Rec.MacNum
                            dr("ItemIndex") = Rec.ItemIndex
                            dr("ItemType") = Rec.ItemType
                            dr("DialCode") = Rec.DialCode
                            dr("Description") = Rec.Description
                            dt.Rows.Add(dr)
                        Next

                        Using cb As DbCommandBuilder = GetDbCommandBuilder(da)
                            ' Only an insert command is built because every row in the table is
                            ' new.
                            da.InsertCommand = cb.GetInsertCommand
                            PerformUpdate(da, dt)
                        End Using
                    End Using
                End Using
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
#End Region

End Class ' BaseAccess
