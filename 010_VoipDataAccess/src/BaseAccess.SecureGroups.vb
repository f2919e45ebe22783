' Maintains the security-group permission maps, where each group owns SECUREGROUPMAPS rows keyed
' by MapNum and each row holds a 64-bit mask in which bit N of map M belongs to SecureID M*64+N
' and a set bit means dialing to that ID is allowed. The two SetPerm methods flip single bits,
' either for many IDs in one group or for one ID across many groups. They write the changed rows
' back through a command builder and then stamp devices so they get rechecked. The private
' synchronize methods rebuild maps from caller-supplied masks and create SECUREGROUPS rows for
' groups that lack them, while the remaining methods read, add, edit and delete SECUREGROUPS and
' SECUREIDS rows. Every method catches its own exceptions, traces them and reports failure through
' its Boolean result instead of throwing.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Math
Imports System.DateTime
Imports System.Reflection
Imports Nortavio.Common
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Security Groups Maps"
    ''' <summary>
    ''' Applies a batch of permission changes for one group. Each record whose GroupID equals
    ''' GroupID and whose SecureID is above 0 sets or clears that ID's bit in the group's map row,
    ''' and the row is created when its MapNum does not exist yet. Records for other groups, or with
    ''' SecureID 0 or less, are skipped. MapsAdded reports whether any map row was created. The
    ''' result is True when nothing needed writing or when writing and stamping went through, and
    ''' False on an exception or a failed stamp.
    ''' </summary>
    Public Function SecureGroupMaps_SetPermByGroup(ByVal GroupID As String, ByVal PermRecs As List(Of dbPermGroup), _
                                                    ByRef MapsAdded As Boolean) As Boolean
        Try
            Dim PermIndex As Integer
            Dim Cmd As String
            Dim Status As Boolean = True
            Dim UpdateOK As Boolean
            Dim MapChanged As Boolean
            Dim DevGroupID As String
            Dim SecureID, SType As Integer
            Dim MapNum, FieldNum As Integer
            Dim DestMask, DestMap, NewMap As ULong
            Dim MapChange As Boolean = False
            ' Once True, the final step stamps devices through the SecureDest condition instead of
            ' only the MACs collected in MacsChangedHash, and later records no longer look up
            ' their MACs.
            Dim DoCondStamp As Boolean = False

            MapsAdded = False
            Dim PortMac As String
            Dim SMRow As DataRow
            Dim SMRows() As DataRow
            Dim MacsChangedHash As HashSet(Of String)

            'make sure there are changes to be made
            If PermRecs IsNot Nothing AndAlso PermRecs.Count > 0 Then

                'Read GroupID maps
                Cmd = "SELECT * FROM SECUREGROUPMAPS WHERE " & _
                     "(GroupID='" & FixString(GroupID) & "') ORDER BY MapNum"
                ' Loads all existing map rows of this group. FillSchema runs before Fill so the
                ' table carries the key and column information that the later Select calls and the
                ' command builder work from.
                Using SMTable As New DataTable("SECUREGROUPMAPS"), SMAdapter As DbDataAdapter = GetDbDataAdapter(Cmd)
                    SMAdapter.FillSchema(SMTable, SchemaType.Source)
                    SMAdapter.Fill(SMTable)

                    ' Joins each SecureID to its port row so that a changed port ID can be traced
                    ' to the MacNum of its parent device. IDs with no SECUREPORTS row come back
                    ' with a NULL MacNum.
                    Cmd = "SELECT A.*, B.MacNum FROM SECUREIDS AS A LEFT OUTER JOIN " & _
                        "SECUREPORTS AS B ON A.SecureID=B.SecureID ORDER BY A.SecureID"
                    Using IDsTable As New DataTable("SECUREIDS"), IDsAdapter As DbDataAdapter = GetDbDataAdapter(Cmd)
                        IDsAdapter.FillSchema(IDsTable, SchemaType.Source)
                        ' FillSchema copies nullability from the source, but the outer join yields
                        ' NULL MacNum for IDs that are not ports, so the constraint is relaxed
                        ' before Fill to keep those rows from failing to load.
                        IDsTable.Columns("MacNum").AllowDBNull = True
                        IDsAdapter.Fill(IDsTable)

                        'create collections to keep track of changed MACs
                        MacsChangedHash = New HashSet(Of String)

                        'check for changes
                        For PermIndex = 0 To PermRecs.Count - 1

                            'get current map data
                            MapChanged = False
                            ' The group in each record is compared with GroupID, so a mixed list
                            ' can be passed in and only the matching records take effect.
                            DevGroupID = PermRecs(PermIndex).GroupID
                            SecureID = PermRecs(PermIndex).SecureID

                            'check that IDs match and SecureID > 0
                            If DevGroupID = GroupID And SecureID > 0 Then

                                'determine field number & create bit mask
                                MapNum = SecureID \ 64
                                ' Each map row covers 64 IDs. For SecureID 130, MapNum = 130 \ 64
                                ' = 2, FieldNum = 130 Mod 64 = 2 and DestMask = 2^2 = 4, so bit 2
                                ' of map row 2 holds this ID's permission.
                                FieldNum = SecureID Mod 64
                                DestMask = Pow(2, FieldNum)

                                'find the correct index
                                Erase SMRows
                                Cmd = "MapNum=" & MapNum
                                SMRows = SMTable.Select(Cmd)
                                If SMRows.Length = 0 Then
                                    'need to add this one
                                    DestMap = 0
                                    ' A new row starts from an empty map, and because MapChanged
                                    ' is True its value is written below even when the bit ends up
                                    ' clear.
                                    MapChanged = True
                                    MapsAdded = True      'indicate new record
                                    DoCondStamp = True          'need to do a checkup in case this group is being used on the device
                                    SMRow = SMTable.NewRow
                                    SMRow("GroupID") = GroupID
                                    SMRow("MapNum") = MapNum
                                Else
                                    'read existing values
                                    SMRow = SMRows(0)
                                    DestMap = Security_ReadMap(SMRow)
                                End If

                                'change the map
                                If PermRecs(PermIndex).DialAllowed Then
                                    NewMap = DestMap Or DestMask
                                Else
                                    NewMap = DestMap And Not DestMask
                                End If

                                'check if map changed
                                If MapChanged Or DestMap <> NewMap Then
                                    Security_WriteMap(SMRow, NewMap)
                                    MapChange = True
                                End If
                                ' The new row is added only after its map value has been written,
                                ' so it enters the table complete and is sent as one insert.
                                If MapChanged Then
                                    'add row if new
                                    SMTable.Rows.Add(SMRow)
                                End If

                                'check for devices linked to this GroupID
                                If Not DoCondStamp Then
                                    ' Per-device tracking only matters while no blanket stamp is
                                    ' pending. A changed Group-type ID forces the blanket stamp,
                                    ' and a changed Port-type ID records the MacNum of its parent
                                    ' so that only that device is stamped. IDs of other types, IDs
                                    ' missing from SECUREIDS, and ports with a NULL MacNum add
                                    ' nothing.
                                    If MapChanged Or DestMap <> NewMap Then

                                        'find matching security ID
                                        Erase SMRows
                                        Cmd = "SecureID=" & SecureID
                                        ' SMRows and SMRow are reused for the SECUREIDS lookup, so
                                        ' from here on in this iteration SMRow no longer refers to
                                        ' a map row.
                                        SMRows = IDsTable.Select(Cmd)
                                        If SMRows.Length > 0 Then

                                            'get the security type
                                            SMRow = SMRows(0)
                                            SType = SMRow("SecureType")

                                            'check type of SecureID
                                            If SType = SecureTypes.Group Then

                                                'just force condition for a group
                                                DoCondStamp = True
                                            ElseIf SType = SecureTypes.Port Then

                                                'get the parent MAC
                                                If Not IsDBNull(SMRow("MacNum")) Then

                                                    'get the MAC number
                                                    PortMac = SMRow("MacNum")

                                                    'check if the MAC has already been added to the list
                                                    If Not MacsChangedHash.Contains(PortMac) Then

                                                        'add the mac
                                                        MacsChangedHash.Add(PortMac)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        'check if any rows set
                        If MapChange Then

                            'write new recs to db
                            Using SMBuilder As DbCommandBuilder = GetDbCommandBuilder(SMAdapter)
                                ' The builder derives the INSERT and UPDATE statements from the
                                ' adapter's SELECT. No delete command is set because this method
                                ' never removes map rows.
                                SMAdapter.InsertCommand = SMBuilder.GetInsertCommand
                                SMAdapter.UpdateCommand = SMBuilder.GetUpdateCommand
                                PerformUpdate(SMAdapter, SMTable)
                            End Using

                            'condition pending
                            If DoCondStamp Then
                                'set securing condition
                                UpdateOK = SecureBoxes_SetSecureStamp(DevConditionTypes.SecureDest)
                                ' The SecureDest condition covers the case where a map row was
                                ' added or a Group-type ID changed. Otherwise only the collected
                                ' MACs are stamped, and that set can be empty when only non-port
                                ' IDs changed.
                                If Not UpdateOK Then
                                    Status = False
                                End If
                            Else
                                'set stamps for all changed devices
                                UpdateOK = SecureBoxes_SetSecureStamp(MacsChangedHash)
                                If Not UpdateOK Then
                                    Status = False
                                End If
                            End If
                        End If
                    End Using
                End Using
            End If
            ' Status stays True when PermRecs is empty or Nothing, and when no bit actually
            ' changed.
            Return Status

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies permission changes for one SecureID across many groups. Only records with this
    ''' SecureID and a non-empty GroupID are used, and each one sets or clears the same bit in that
    ''' group's map row at MapNum, creating the row if it is absent. SecureType decides which
    ''' devices get stamped afterwards. A SecureID of 0 or less changes nothing and returns True.
    ''' The result is False on an exception or a failed stamp.
    ''' </summary>
    Public Function SecureGroupMaps_SetPermByID(ByVal SecureID As Integer, ByVal SecureType As SecureTypes, _
                                        ByVal PermRecs As List(Of dbPermGroup), _
                                        ByRef MapsAdded As Boolean) As Boolean
        Try
            Dim PermIndex As Integer
            Dim Cmd As String
            Dim Status As Boolean = True
            Dim UpdateOK As Boolean
            Dim MapChanged As Boolean
            Dim DevGroupID As String
            Dim DevSecureID, MapNum, FieldNum As Integer
            Dim DestMask, DestMap, NewMap As ULong
            Dim MapChange As Boolean = False
            Dim MacChanged As String
            Dim SMRow As DataRow
            Dim SMRows() As DataRow

            MapsAdded = False

            'make sure there are changes to be made
            If PermRecs IsNot Nothing AndAlso PermRecs.Count > 0 _
            And SecureID > 0 Then

                'determine field number & create bit mask
                MapNum = SecureID \ 64
                ' The mask is computed once because every record used must carry this same
                ' SecureID. For example, SecureID 70 gives MapNum 1, FieldNum 6 and DestMask 64.
                FieldNum = SecureID Mod 64
                DestMask = Pow(2, FieldNum)

                'Read all maps for this SecureID
                Cmd = "SELECT * FROM SECUREGROUPMAPS WHERE " & _
                    "(MapNum=" & MapNum & ") ORDER BY GroupID"
                ' Only map rows with this MapNum are loaded, so filtering SMTable by GroupID finds
                ' the row that holds this ID's bit for that group, and the first match is the one
                ' changed.
                Using SMTable As New DataTable("SECUREGROUPMAPS"), SMAdapter As DbDataAdapter = GetDbDataAdapter(Cmd)
                    SMAdapter.FillSchema(SMTable, SchemaType.Source)
                    SMAdapter.Fill(SMTable)

                    'check for changes
                    For PermIndex = 0 To PermRecs.Count - 1

                        'get current map data
                        MapChanged = False
                        DevGroupID = PermRecs(PermIndex).GroupID
                        DevSecureID = PermRecs(PermIndex).SecureID

                        'check that IDs match
                        If Len(DevGroupID) > 0 And DevSecureID = SecureID Then

                            'find the correct index
                            Erase SMRows
                            Cmd = "(GroupID='" & _
                                FixString(DevGroupID) & "')"
                            SMRows = SMTable.Select(Cmd)
                            If SMRows.Length = 0 Then
                                'need to add this one
                                DestMap = 0
                                ' A missing row means the group has no map for this range yet.
                                ' MapsAdded is raised, which later forces the SecureDest stamp
                                ' whatever the SecureType.
                                MapChanged = True
                                MapsAdded = True      'indicate new record
                                SMRow = SMTable.NewRow
                                SMRow("GroupID") = DevGroupID
                                SMRow("MapNum") = MapNum
                            Else
                                'read existing values
                                SMRow = SMRows(0)
                                DestMap = Security_ReadMap(SMRow)
                            End If

                            'change the map
                            If PermRecs(PermIndex).DialAllowed Then
                                ' With FieldNum 6, an allowed record ORs 64 into the map, and a
                                ' refused one ANDs the map with the complement of 64, which clears
                                ' only that bit.
                                NewMap = DestMap Or DestMask
                            Else
                                NewMap = DestMap And Not DestMask
                            End If

                            'check if map changed
                            If MapChanged Or DestMap <> NewMap Then
                                Security_WriteMap(SMRow, NewMap)
                                MapChange = True
                            End If
                            If MapChanged Then
                                'add row if new
                                SMTable.Rows.Add(SMRow)
                            End If
                        End If
                    Next

                    'write new recs to db
                    If MapChange Then

                        Using SMBuilder As DbCommandBuilder = GetDbCommandBuilder(SMAdapter)
                            SMAdapter.InsertCommand = SMBuilder.GetInsertCommand
                            SMAdapter.UpdateCommand = SMBuilder.GetUpdateCommand
                            ' Added and modified rows both go out in this one call, through the
                            ' insert and update commands set just above.
                            PerformUpdate(SMAdapter, SMTable)
                        End Using

                        'condition pending
                        If SecureType = SecureTypes.Group Or MapsAdded Then
                            'set securing condition
                            UpdateOK = SecureBoxes_SetSecureStamp(DevConditionTypes.SecureDest)
                            ' A Group-type ID, or any newly added map row, stamps devices through
                            ' the SecureDest condition.
                            If Not UpdateOK Then
                                Status = False
                            End If
                        ElseIf SecureType = SecureTypes.Port Then
                            'get the parent MAC
                            Cmd = "SELECT MacNum FROM SECUREPORTS WHERE " & _
                                "(SecureID=" & SecureID & ")"
                            ' For a Port-type ID without new rows, only the device owning that
                            ' port is stamped, using the MacNum read from SECUREPORTS. An empty
                            ' result stamps nothing and Status stays True. Other types with no new
                            ' row get no stamp at all.
                            MacChanged = ExecuteStrQuery(Cmd)
                            If Len(MacChanged) > 0 Then
                                'set stamps for all changed devices
                                If Not SecureBoxes_SetSecureStamp(MacChanged) Then
                                    Status = False
                                End If
                            End If
                        End If
                    End If
                End Using
            End If
            Return Status

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the maps of one group (when SingleGroup is non-empty) or of every SECUREGROUPS row
    ''' from two mask arrays indexed by MapNum. Existing bits survive only where AllMaps has them,
    ''' SuperMaps bits are always added, and groups flagged SuperDest receive every AllMaps bit.
    ''' Missing map rows are created, and rows whose MapNum lies beyond the last index of AllMaps
    ''' are deleted. SuperMaps needs at least as many entries as AllMaps, otherwise indexing it
    ''' throws and the method returns False.
    ''' </summary>
    Private Function SecureGroupMaps_Synchronize(ByVal AllMaps() As ULong, _
                            ByVal SuperMaps() As ULong, ByVal SingleGroup As String) As Boolean
        Try
            Dim Cmd As String
            Dim GroupPos As Integer
            Dim Status As Boolean = True
            Dim GroupID As String
            Dim SuperDest As Boolean
            Dim CurrentMap As ULong
            Dim ExistingMap As ULong
            Dim MapNum As Integer
            Dim DoUpdate As Boolean
            Dim DoDevUpdate As Boolean = False
            Dim DoTableUpdate As Boolean = False
            Dim SMRows() As DataRow
            Dim SMRow As DataRow = Nothing

            'get all records from the groups table where superDest = true
            If Len(SingleGroup) > 0 Then
                ' With SingleGroup set, both this query and the map query narrow to that group, so
                ' rows of other groups are never read or changed.
                Cmd = "SELECT * FROM SECUREGROUPS WHERE " & _
                        "(GroupID='" & FixString(SingleGroup) & "')"
            Else
                Cmd = "SELECT * FROM SECUREGROUPS ORDER BY GroupID"
            End If
            Using SecureGroupsTable As New DataTable("SECUREGROUPS"), SecureGroupsAdapter As DbDataAdapter = GetDbDataAdapter(Cmd)
                SecureGroupsAdapter.FillSchema(SecureGroupsTable, SchemaType.Source)
                SecureGroupsAdapter.Fill(SecureGroupsTable)

                ' When no group matches, including a SingleGroup that does not exist, nothing is
                ' done and True is returned.
                If SecureGroupsTable.Rows.Count > 0 Then

                    'select securegroupmaps table
                    If Len(SingleGroup) > 0 Then
                        Cmd = "SELECT * FROM SECUREGROUPMAPS WHERE " & _
                            "(GroupID='" & FixString(SingleGroup) & "') ORDER BY MapNum"
                    Else
                        ' The loop below walks each group's rows with GroupPos and expects them in
                        ' ascending MapNum, which is the order these queries load them in.
                        Cmd = "SELECT * FROM SECUREGROUPMAPS ORDER BY GroupID, MapNum"
                    End If
                    Using SMTable As New DataTable("SECUREGROUPMAPS"), SMAdapter As DbDataAdapter = GetDbDataAdapter(Cmd)
                        SMAdapter.FillSchema(SMTable, SchemaType.Source)
                        SMAdapter.Fill(SMTable)

                        'go through groups
                        For Each SecureGroupsRow As DataRow In SecureGroupsTable.Rows

                            'get secure group info
                            GroupID = SecureGroupsRow("GroupID")
                            ' SuperDest decides whether the group is given every bit in AllMaps on
                            ' top of its kept and SuperMaps bits.
                            SuperDest = SecureGroupsRow("SuperDest")
                            GroupPos = 0

                            'find matching securegroupmaps rows
                            Erase SMRows
                            Cmd = "GroupID='" & FixString(GroupID) & "'"
                            SMRows = SMTable.Select(Cmd)

                            'go through all maps
                            For MapNum = 0 To UBound(AllMaps)

                                'get the mask
                                ExistingMap = 0
                                DoUpdate = True

                                'look for matching securegroupmaps 
                                SMRow = Nothing
                                ' A row whose MapNum differs from the current index is not
                                ' consumed, and it is compared again at the next index.
                                If SMRows.Length > 0 AndAlso GroupPos < SMRows.Length Then
                                    SMRow = SMRows(GroupPos)
                                    If CInt(SMRow("MapNum")) = MapNum Then
                                        DoUpdate = False

                                        'get the current ID map
                                        ExistingMap = Security_ReadMap(SMRow)
                                    End If
                                End If

                                'start with current map
                                CurrentMap = ExistingMap

                                'check which device records need to be added
                                CurrentMap = CurrentMap And AllMaps(MapNum)

                                'check which device records to add to super destination
                                CurrentMap = CurrentMap Or SuperMaps(MapNum)

                                'check if we should include all dests
                                If SuperDest Then
                                    ' A worked example in 4 bits: existing 1011 And AllMaps 0111
                                    ' leaves 0011, Or SuperMaps 1000 gives 1011, and a SuperDest
                                    ' group then ORs in 0111 to get 1111.
                                    CurrentMap = CurrentMap Or AllMaps(MapNum)
                                End If

                                'look for new record
                                If DoUpdate Then

                                    'create new secure ID entry
                                    SMRow = SMTable.NewRow
                                    ' A created row raises both flags, so the table is written and
                                    ' the SecureDest stamp is set. An edited existing row below
                                    ' raises only DoDevUpdate, which writes the table without
                                    ' stamping.
                                    SMRow("GroupID") = GroupID
                                    SMRow("MapNum") = MapNum
                                    Security_WriteMap(SMRow, CurrentMap)
                                    SMTable.Rows.Add(SMRow)

                                    'flag that a record was added
                                    DoDevUpdate = True
                                    DoTableUpdate = True
                                Else

                                    'check if map changed
                                    If CurrentMap <> ExistingMap Then

                                        'update record
                                        Security_WriteMap(SMRow, CurrentMap)

                                        'flag that a record was changed
                                        DoDevUpdate = True
                                    End If

                                    'skip over this row
                                    GroupPos += 1
                                End If
                            Next

                            'remove rows for securegroupmaps past the end of the IDs table
                            If SMRows.Length > 0 AndAlso GroupPos < SMRows.Length Then

                                'delete all extra records
                                For MapNum = GroupPos To SMRows.Length - 1
                                    ' MapNum is reused here as an index into SMRows, not as a map
                                    ' number. Leftover rows are deleted only when their own MapNum
                                    ' lies past the last AllMaps index, and leftovers with a lower
                                    ' MapNum stay untouched.
                                    SMRow = SMRows(MapNum)
                                    If CInt(SMRow("MapNum")) > UBound(AllMaps) Then
                                        SMRow.Delete()
                                        DoDevUpdate = True
                                        DoTableUpdate = True
                                    End If
                                Next
                            End If
                        Next

                        'write table
                        If DoDevUpdate Then

                            'create a commandbuilder
                            Using SMBuilder As DbCommandBuilder = GetDbCommandBuilder(SMAdapter)

                                'define the update commands
                                SMAdapter.InsertCommand = SMBuilder.GetInsertCommand
                                SMAdapter.UpdateCommand = SMBuilder.GetUpdateCommand
                                ' All three commands are defined because the walk can insert,
                                ' modify and delete rows in the same update.
                                SMAdapter.DeleteCommand = SMBuilder.GetDeleteCommand

                                PerformUpdate(SMAdapter, SMTable)
                            End Using
                        End If

                        'write the requires stamps for ALL devices, including the ones with no records
                        'The condition will be reset after the devices are checked during this power cycle
                        If DoTableUpdate Then
                            If Not SecureBoxes_SetSecureStamp(DevConditionTypes.SecureDest) Then
                                Status = False
                            End If
                        End If
                    End Using
                End If
            End Using
            ' True is also returned when the maps already matched, in which case nothing is
            ' written.
            Return Status

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

#Region "Security Groups"
    ''' <summary>
    ''' Inserts or updates the SECUREGROUPS row keyed by SecRec.GroupID, changing only SuperDest on
    ''' an existing row and leaving maps and device stamps alone. True is returned once
    ''' PerformUpdate finishes without an exception, and False otherwise.
    ''' </summary>
    Public Function SecureGroups_AddEdit(ByVal SecRec As dbSecureGroup) As Boolean
        Dim Status As Boolean = False
        Try
            Dim Cmd As String
            ' NewRec starts False in Visual Basic, so only the empty-table branch turns the
            ' operation into an insert, and only the command that case needs is generated.
            Dim NewRec As Boolean
            Dim SecureGroupsRow As DataRow

            Cmd = "SELECT * FROM SECUREGROUPS " & _
            "WHERE (GroupID='" & FixString(SecRec.GroupID) & "')"
            Using SecureGroupsTable As New DataTable("SECUREGROUPS"), SecureGroupsAdapter As DbDataAdapter = GetDbDataAdapter(Cmd)
                SecureGroupsAdapter.FillSchema(SecureGroupsTable, SchemaType.Source)
                SecureGroupsAdapter.Fill(SecureGroupsTable)

                'check whether insert or update is required
                If SecureGroupsTable.Rows.Count = 0 Then

                    'define SECUREGROUPS  row
                    NewRec = True
                    SecureGroupsRow = SecureGroupsTable.NewRow
                    SecureGroupsRow("GroupID") = SecRec.GroupID
                Else

                    'update existing record
                    SecureGroupsRow = SecureGroupsTable.Rows(0)
                End If

                'update other values
                SecureGroupsRow("SuperDest") = SecRec.SuperDest

                'add a new row if reqd
                If NewRec Then
                    SecureGroupsTable.Rows.Add(SecureGroupsRow)
                End If

                'commit to disk
                Using SecureGroupsBuilder As DbCommandBuilder = GetDbCommandBuilder(SecureGroupsAdapter)

                    'define the update commands
                    If NewRec Then

                        'insert command
                        SecureGroupsAdapter.InsertCommand = SecureGroupsBuilder.GetInsertCommand
                    Else

                        'update command
                        SecureGroupsAdapter.UpdateCommand = SecureGroupsBuilder.GetUpdateCommand
                    End If

                    PerformUpdate(SecureGroupsAdapter, SecureGroupsTable)
                    Status = True
                End Using
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Status
    End Function

    ''' <summary>
    ''' Affects only the SECUREGROUPS table. True is returned whether or not a row matched, since
    ''' the count from PerformCommand is not checked, and False means an exception.
    ''' </summary>
    Public Function SecureGroups_Delete(ByVal GroupID As String) As Boolean
        Try
            Dim Cmd As String

            'remove record from securegroups table
            Cmd = "DELETE FROM SECUREGROUPS WHERE " & _
            "(GroupID='" & FixString(GroupID) & "')"
            PerformCommand(Cmd)

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lists SECUREGROUPS rows whose GroupID has no row in GROUPS. GroupRecs is replaced by a new
    ''' list before the query, so on failure the Finally block leaves the caller an empty list along
    ''' with False.
    ''' </summary>
    Public Function SecureGroups_GetMissingRecs(ByRef GroupRecs As List(Of dbSecureGroup)) As Boolean
        Dim Status As Boolean = False
        Try
            'select the securegroups that don't exist in the groups table
            Dim Cmd As String
            GroupRecs = New List(Of dbSecureGroup)
            Cmd = "SELECT S.* FROM SECUREGROUPS AS S WHERE " & _
                 "(NOT EXISTS (SELECT G.* FROM GROUPS AS G WHERE G.GroupID=S.GroupID)) ORDER BY S.GroupID"

            Using SecureGroupTable As DataTable = FillDataTable("SECUREGROUPS", Cmd)

                For Each Row As DataRow In SecureGroupTable.Rows
                    Dim Rec As New dbSecureGroup
                    Rec.GroupID = Row("GroupID")
                    Rec.SuperDest = Row("SuperDest")
                    GroupRecs.Add(Rec)
                Next

                'indicate it worked
                Status = True
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            If Not Status Then GroupRecs.Clear()
        End Try
        Return Status
    End Function

    ''' <summary>
    ''' Fills SecRec from the group's row and returns True when one exists. When no row matches,
    ''' SecRec is not assigned and False is returned.
    ''' </summary>
    Public Function SecureGroups_GetItem(ByVal GroupID As String, ByRef SecRec As dbSecureGroup) As Boolean
        Dim RetVal As Boolean = False
        Try
            Dim Cmd As String
            Dim SecureGroupsRow As DataRow
            Cmd = "SELECT * FROM SECUREGROUPS WHERE " & _
            "(GroupID='" & FixString(GroupID) & "')"

            Using SecureGroupTable As DataTable = FillDataTable("SECUREGROUPS", Cmd)
                If SecureGroupTable.Rows.Count > 0 Then
                    'use single row
                    SecureGroupsRow = SecureGroupTable.Rows(0)

                    'define SECUREGROUP record
                    SecRec = New dbSecureGroup
                    SecRec.GroupID = SecureGroupsRow("GroupID")
                    SecRec.SuperDest = SecureGroupsRow("SuperDest")

                    'update return val
                    RetVal = True
                End If
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Returns the groups keyed by GroupID, limited to rows with SuperDest set when SuperOnly is
    ''' True. A repeated GroupID would make Dictionary.Add throw, which like any other failure ends
    ''' with an empty dictionary and False.
    ''' </summary>
    Public Function SecureGroups_GetAll(ByVal SuperOnly As Boolean, ByRef SecRecs As Dictionary(Of String, dbSecureGroup)) As Boolean
        Dim Status As Boolean = False
        Try
            'select securegroups
            SecRecs = New Dictionary(Of String, dbSecureGroup)
            Dim Cmd As String
            If SuperOnly Then
                Cmd = "SELECT * FROM SECUREGROUPS WHERE " & BoolCond("SuperDest", True) & _
                    " ORDER BY GroupID"
            Else
                Cmd = "SELECT * FROM SECUREGROUPS ORDER BY GroupID"
            End If

            Using SecureGroupTable As DataTable = FillDataTable("SECUREGROUPS", Cmd)
                Dim GroupID As String, GroupRec As dbSecureGroup
                For Each Row As DataRow In SecureGroupTable.Rows
                    GroupID = Row("GroupID")
                    GroupRec = New dbSecureGroup
                    GroupRec.GroupID = GroupID
                    GroupRec.SuperDest = Row("SuperDest")
                    SecRecs.Add(GroupID, GroupRec)
                Next

                'indicate it worked
                Status = True
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            If Not Status Then SecRecs.Clear()
        End Try
        Return Status
    End Function

    ''' <summary>
    ''' Runs the same queries as the dictionary overload but keeps the rows in GroupID order in a
    ''' list, so no key needs to be unique.
    ''' </summary>
    Public Function SecureGroups_GetAll(ByVal SuperOnly As Boolean, ByRef SecRecs As List(Of dbSecureGroup)) As Boolean
        Dim Status As Boolean = False
        Try
            'select securegroups
            SecRecs = New List(Of dbSecureGroup)
            Dim Cmd As String
            If SuperOnly Then
                Cmd = "SELECT * FROM SECUREGROUPS WHERE " & BoolCond("SuperDest", True) & _
                    " ORDER BY GroupID"
            Else
                Cmd = "SELECT * FROM SECUREGROUPS ORDER BY GroupID"
            End If

            Using SecureGroupTable As DataTable = FillDataTable("SECUREGROUPS", Cmd)
                Dim GroupRec As dbSecureGroup
                For Each Row As DataRow In SecureGroupTable.Rows
                    GroupRec = New dbSecureGroup
                    GroupRec.GroupID = Row("GroupID")
                    GroupRec.SuperDest = Row("SuperDest")
                    SecRecs.Add(GroupRec)
                Next

                'indicate it worked
                Status = True
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            If Not Status Then SecRecs.Clear()
        End Try
        Return Status
    End Function

    ''' <summary>
    ''' Creates a SECUREGROUPS row for every GROUPS GroupID that has none, but only while
    ''' UseSecurity is set in the secure system record. Each new row takes that record's
    ''' DefDestGroup as its SuperDest. If the record cannot be read, nothing is created and False is
    ''' returned. All devices are stamped with the SecureDest condition only when rows were
    ''' inserted.
    ''' </summary>
    Private Function SecureGroups_Synchronize() As Boolean
        Try
            Dim Cmd As String
            Dim SecureDevices As Boolean
            Dim Status As Boolean = True
            Dim GroupID As String
            Dim SDest As Boolean
            Dim BufferRow As DataRow
            Dim SecureGroupsRow As DataRow

            'check if secure system is secured (don't bother adding groups if it's not secured)
            Dim SSRec As dbSecureSystem = Nothing
            If SecureSystem_GetItem(SSRec) Then
                SecureDevices = SSRec.UseSecurity
                SDest = SSRec.DefDestGroup
            Else
                Status = False
            End If

            'check for new secure groups we need to create
            If SecureDevices Then

                'create SECUREGROUP records for all missing Group records
                Cmd = "SELECT DISTINCT A.GroupID FROM GROUPS AS A WHERE " & _
                    "(NOT EXISTS (SELECT B.GroupID FROM SECUREGROUPS AS B WHERE A.GroupID=B.GroupID))" & _
                    " ORDER BY A.GroupID"
                Using GroupsTable As DataTable = FillDataTable("GROUPS", Cmd)

                    If GroupsTable.Rows.Count > 0 Then

                        'get table struct
                        Cmd = "SELECT * FROM SECUREGROUPS WHERE 1=2"
                        Using SecureGroupsTable As New DataTable("SECUREGROUPS"), SecureGroupsAdapter As DbDataAdapter = GetDbDataAdapter(Cmd)
                            SecureGroupsAdapter.FillSchema(SecureGroupsTable, SchemaType.Source)
                            SecureGroupsAdapter.Fill(SecureGroupsTable)

                            'add rows for missing records
                            For Each BufferRow In GroupsTable.Rows
                                ' Rows are added for every missing GroupID and written together by
                                ' the single PerformUpdate below.
                                GroupID = BufferRow("GroupID")
                                SecureGroupsRow = SecureGroupsTable.NewRow
                                SecureGroupsRow("GroupID") = GroupID
                                SecureGroupsRow("SuperDest") = SDest
                                SecureGroupsTable.Rows.Add(SecureGroupsRow)
                            Next

                            'write new records
                            Using SecureGroupsBuilder As DbCommandBuilder = GetDbCommandBuilder(SecureGroupsAdapter)
                                SecureGroupsAdapter.InsertCommand = SecureGroupsBuilder.GetInsertCommand
                                PerformUpdate(SecureGroupsAdapter, SecureGroupsTable)
                            End Using
                        End Using

                        'set the condition
                        If Not SecureBoxes_SetSecureStamp(DevConditionTypes.SecureDest) Then Status = False
                    End If
                End Using
            End If
            Return Status

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

#Region "Security IDs - Groups, Devices, Ports"
    ''' <summary>
    ''' Inserts one SECUREIDS row, with SecureType written as its numeric enum value and SuperSource
    ''' formatted by FixBool. IDs of 0 or less are refused with False, matching the other methods
    ''' here that skip such IDs. True is returned only when PerformCommand reports exactly one
    ''' affected row.
    ''' </summary>
    Public Function SecureIDS_Add(ByVal IDRec As dbSecureID) As Boolean
        Try
            Dim Cmd As String
            Dim Status As Boolean = False

            'add a secureids row
            If IDRec.SecureID > 0 Then
                Cmd = "INSERT INTO SECUREIDS ([SecureID], [SecureType], [SuperSource]) VALUES (" & _
                        IDRec.SecureID & ", " & IDRec.SecureType & ", " & FixBool(IDRec.SuperSource) & ")"
                If PerformCommand(Cmd) = 1 Then
                    Status = True
                End If
            End If
            Return Status

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
#End Region

End Class
