Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Partial Public Class BaseAccess
    Inherits AccessHost

    Public Function Failover_GetItem(ByRef ItemRec As VoipDataAccess.DataItems.dbFailover,
                                    ByVal MacNum As String) As Boolean
        Dim myRow As DataRow
        Dim sqlCmd As String
        Dim Result As Boolean = False
        'Reads a failover entry for the given MAC address, returning the values in the record
        'Returns true if successful, false if an error occurred
        'Returns True and sets ItemRec=Nothing if no item for the given MAC exists
        'Or returns True and sets ItemRec to the values in the dbFailover record for the device
        Try

            ' Cleared first so that both the no-match path and an early error return ItemRec as
            ' Nothing.
            ItemRec = Nothing

            ' The inner join with BOXES supplies DevType. A failover row whose MAC has no BOXES
            ' entry is reported as not found.
            sqlCmd = "SELECT A.*, B.DevType FROM FAILOVER AS A INNER JOIN BOXES AS B ON A.MacNum=B.MacNum WHERE (A.MacNum='" &
                    FixString(MacNum) & "')"
            Using FailTable As DataTable = FillDataTable("FAILOVER", sqlCmd)
                If FailTable.Rows.Count = 0 Then
                    'No matching failover was found, but this is not an error
                    Result = True
                    Exit Try
                End If

                ' Only the first matching row is used if more than one exists.
                myRow = FailTable.Rows(0)
                ItemRec = New dbFailover
                ItemRec.MacNum = CStr(myRow.Item("MacNum"))
                ItemRec.IsPrimary = CBool(myRow.Item("IsPrimary"))
                ItemRec.VHID = CInt(myRow.Item("VHID"))
                ItemRec.VirtualIP = CStr(myRow.Item("VirtualIP"))
                ItemRec.PeerIP = CStr(myRow.Item("PeerIP"))
                ItemRec.PeerHost = CStr(myRow.Item("PeerHost"))
                ItemRec.DevType = CInt(myRow.Item("DevType"))
                Result = True
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return Result
    End Function

    Public Function Failover_GetMatches(ByVal SourceRec As VoipDataAccess.DataItems.dbFailover,
                                        ByVal ExcludeReplaced As Boolean,
                                        ByRef FailRecs As List(Of dbFailover)) As Boolean
        'Returns entries in the Failover table which have the same VHID and Virtual IP as the specified
        ' source record, but which have a different MAC address
        'If ExcludeReplaced=True, any entries in the result set which use a MAC of a device that is
        ' marked as replaced will not be included in the final search results
        'Returns True with the list of matches in FailRecs() if successful, False if an error occurred
        'Returns True and FailRecs with no elements if no matches were found
        Dim myRow As DataRow
        Dim myFailItem As dbFailover
        Dim sqlCmd As String
        Dim Result As Boolean

        Try
            Result = True

            FailRecs = New List(Of dbFailover)

            'Get any rows with the same VHID and virtual IP, except for the entry for the specified MAC
            sqlCmd = "SELECT A.*, B.DevType FROM FAILOVER AS A INNER JOIN BOXES AS B ON A.MacNum=B.MacNum" &
                    " WHERE (A.VHID=" & SourceRec.VHID & ") AND (A.VirtualIP='" & FixString(SourceRec.VirtualIP) &
                    "') AND (B.DevType=" & SourceRec.DevType & ") AND (A.MacNum <> '" & FixString(SourceRec.MacNum) & "')"
            ' The query also requires the same DevType as SourceRec, and the join drops failover
            ' rows with no BOXES entry.
            If ExcludeReplaced Then
                sqlCmd &= " AND " & BoolCond("B.WasReplaced", False)
            End If
            sqlCmd &= " ORDER BY A.MacNum"
            Using FailTable As DataTable = FillDataTable("FAILOVER", sqlCmd)

                For Each myRow In FailTable.Rows
                    myFailItem = New dbFailover
                    myFailItem.MacNum = CStr(myRow.Item("MacNum"))
                    myFailItem.IsPrimary = CBool(myRow.Item("IsPrimary"))
                    myFailItem.VHID = CInt(myRow.Item("VHID"))
                    myFailItem.VirtualIP = CStr(myRow.Item("VirtualIP"))
                    myFailItem.PeerIP = CStr(myRow.Item("PeerIP"))
                    myFailItem.PeerHost = CStr(myRow.Item("PeerHost"))
                    myFailItem.DevType = CInt(myRow.Item("DevType"))
                    FailRecs.Add(myFailItem)
                Next
            End Using
            Return Result
        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Result is False only after the Catch has run, so on any error the caller's list is
            ' emptied rather than left partly filled. The Finally runs after the Catch's Return
            ' has been chosen but still clears the same list object the caller holds.
            If Not Result Then
                FailRecs.Clear()
            End If
        End Try
    End Function

    Public Function Failover_VirtualIPUsed(ByVal IPAddr As String) As Boolean
        'Returns True if the specified IP address has been assigned as a virtual IP to either
        ' of the interfaces on any device, otherwise returns False
        Dim sqlCmd As String
        Dim IPCount As Integer
        Dim Result As Boolean = False

        Try
            ' The match is an exact string comparison on VirtualIP, with no parsing or normalizing
            ' of the address.
            sqlCmd = "SELECT COUNT(*) FROM FAILOVER WHERE VirtualIP='" & FixString(IPAddr) & "'"
            IPCount = ExecuteIntQuery(sqlCmd)
            If IPCount > 0 Then
                Result = True
            End If

            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' An error returns False, the same answer as an address that is not in use.
            Return Result
        End Try
    End Function

    Public Function FeatureDefs_Exists(Optional ByVal MacNum As String = Nothing) As Boolean
        'Returns True if any feature definitions exist for the specified MAC address, or returns
        ' True if any feature definitions exist at all if MacNum=Nothing or is an empty string
        Dim sqlCmd As String
        Dim DefCount As Integer
        Dim Result As Boolean = False

        Try
            sqlCmd = "SELECT COUNT(*) FROM FEATUREDEFS"
            ' A whitespace-only MacNum is treated like Nothing and counts definitions for all
            ' devices.
            If Not String.IsNullOrWhiteSpace(MacNum) Then
                sqlCmd &= " WHERE (MacNum='" & FixString(MacNum) & "')"
            End If

            DefCount = ExecuteIntQuery(sqlCmd)
            If DefCount > 0 Then
                Result = True
            End If

            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' Nothing converts to False for a Boolean, so an error reads the same as "no
            ' definitions".
            Return Nothing
        End Try
    End Function

    Public Function FeatureDefs_Delete(ByVal MacNum As String) As Boolean
        'Deletes any existing feature definitions for the given device
        'Returns True on success, False on error
        Dim sqlCmd As String
        Try
            sqlCmd = "DELETE FROM FEATUREDEFS WHERE (MacNum='" & FixString(MacNum) & "')"
            PerformCommand(sqlCmd)
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function FeatureDefs_GetAllDevices(ByRef AllMacs As HashSet(Of String)) As Boolean
        'Returns the MAC address for every device having one or more feature definitions stored in the DB
        'Returns True on success with the result in AllMacs(), or False if an error occurred
        Dim TempMac As String
        Dim sqlCmd As String
        Dim myRow As DataRow


        Try
            ' A new set is created on every call. If a later row fails, the caller keeps the rows
            ' added so far while False is returned.
            AllMacs = New HashSet(Of String)

            ' DISTINCT already removes repeated MACs. The HashSet would also ignore duplicates.
            sqlCmd = "SELECT DISTINCT MacNum FROM FEATUREDEFS ORDER BY MacNum"
            Using myTable As DataTable = FillDataTable("FEATUREDEFS", sqlCmd)

                For Each myRow In myTable.Rows
                    TempMac = CStr(myRow.Item("MacNum"))
                    AllMacs.Add(TempMac)
                Next
            End Using

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function FeatureDefs_GetForDevice(ByVal MacNum As String,
                                            ByRef Defs As List(Of FeatureDef)) As Boolean
        'Fills Defs() with FeatureDef objects representing the feature definitions stored in the DB
        ' for the specified device
        'Returns True on success, False if an error occurred
        Dim myRow As DataRow
        Dim sqlCmd As String
        Dim NewDef As FeatureDef

        Try
            ' A device with no stored definitions gives an empty list and True.
            Defs = New List(Of FeatureDef)

            'Read feature definitions from table
            sqlCmd = "SELECT * FROM FEATUREDEFS WHERE (MacNum='" & FixString(MacNum) &
                        "') ORDER BY DefIndex"
            ' Ordering by DefIndex returns the definitions in the order FeatureDefs_SetForDevice
            ' saved them.
            Using FeatTable As DataTable = FillDataTable("FEATUREDEFS", sqlCmd)

                For Each myRow In FeatTable.Rows
                    NewDef = New FeatureDef
                    NewDef.GroupTag = CStr(myRow.Item("GroupTag"))
                    NewDef.FeatTag = CStr(myRow.Item("FeatTag"))
                    NewDef.FeatValue = CStr(myRow.Item("FeatValue"))
                    Defs.Add(NewDef)
                Next
            End Using

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function FeatureDefs_SetForDevice(ByVal MacNum As String,
                                            ByVal Defs As List(Of FeatureDef)) As Boolean
        'Deletes any feature definitions currently stored in the DB for the specified device,
        ' and replaces them with the new entries now stored in Defs()
        'Returns True on success, False if an error occurred
        Dim myRow As DataRow
        Dim i As Integer
        Dim sqlCmd As String
        Dim Success As Boolean = True

        Try
            'Remove any existing defs for the specified device
            If Not FeatureDefs_Delete(MacNum) Then
                Success = False
                Exit Try
            End If
            ' When Defs is Nothing or empty, the call only deletes, which clears the device's
            ' definitions.
            If Defs IsNot Nothing AndAlso Defs.Count > 0 Then
                ' 1=2 matches no rows, so the table gets only the FEATUREDEFS column layout. Every
                ' row later sent to the database is one of the new rows added below.
                sqlCmd = "SELECT * FROM FEATUREDEFS WHERE 1=2"
                Using FeatTable As New DataTable("FEATUREDEFS")
                    Using myAdapter As Common.DbDataAdapter = GetDbDataAdapter(sqlCmd)
                        myAdapter.FillSchema(FeatTable, SchemaType.Source)
                        myAdapter.Fill(FeatTable)

                        'Add the new defs to the table
                        For i = 0 To Defs.Count - 1
                            myRow = FeatTable.NewRow
                            myRow.Item("MacNum") = MacNum
                            ' DefIndex records list position so FeatureDefs_GetForDevice can
                            ' return the defs in the same order. For example, three defs are
                            ' stored as 0, 1 and 2.
                            myRow.Item("DefIndex") = i
                            myRow.Item("GroupTag") = Defs(i).GroupTag
                            myRow.Item("FeatTag") = Defs(i).FeatTag
                            myRow.Item("FeatValue") = Defs(i).FeatValue
                            FeatTable.Rows.Add(myRow)
                        Next

                        'Update the dababase from the table
                        Using myBuilder As Common.DbCommandBuilder = GetDbCommandBuilder(myAdapter)
                            ' Only new rows exist in the table, so the insert command is the only
                            ' one the update needs.
                            myAdapter.InsertCommand = myBuilder.GetInsertCommand()
                            PerformUpdate(myAdapter, FeatTable)
                        End Using
                    End Using
                End Using
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function Features_GetDeviceSet(ByRef FeatSet As FeatureSet,
                                        ByVal MacNum As String,
                                        Optional ByVal LimitTypes As List(Of DeviceEnums.FeatureTypes) = Nothing,
                                        Optional ByVal SupportedOnly As Boolean = False) As Boolean
        'Reads the current feature values for the specified device from the DB and returns them in FeatSet
        'If LimitTypes() is specified and contains one or more elements, then results will be limited 
        ' to those feature types listed in LimitTypes()
        'If SupportedOnly=True, results will be limited to features that the firmware reports as supported
        ' (i.e. FeatState=True in the DB)
        'Results will not include Unknown items
        'Returns True on success, False if an error occurred
        'Returns True if no matching items were found (FeatSet will have a Count=0 in this scenario)
        Dim sqlCmd, ConditionClause As String
        Dim Success, KeepIt, FeatState As Boolean
        Dim DBRow As DataRow
        Dim NewItem As FeatureItem
        Dim FType As DeviceEnums.FeatureTypes
        Dim TypeIDs As List(Of Integer)

        Try
            Success = True
            ' A new FeatureSet is created even when no rows match, so FeatSet is never Nothing
            ' after a successful call.
            FeatSet = New FeatureSet(MacNum)

            'Read feature values from table
            sqlCmd = "SELECT * FROM FEATURES WHERE (MacNum='" & FixString(MacNum) & "')"
            If SupportedOnly Then
                sqlCmd &= " AND " & BoolCond("FeatState", True)
            End If
            If LimitTypes IsNot Nothing AndAlso LimitTypes.Count > 0 Then
                ' Build_FieldMatchCond takes integer IDs, so each enum value is converted to its
                ' underlying integer.
                TypeIDs = LimitTypes.ConvertAll(Of Integer)(Function(value) DirectCast(value, Integer))
                ConditionClause = Build_FieldMatchCond("FeatType", TypeIDs)
                sqlCmd &= " AND " & ConditionClause
            End If
            ' Items are added in ascending FeatType order.
            sqlCmd &= " ORDER BY FeatType"

            Using FeatTable As DataTable = FillDataTable("FEATURES", sqlCmd)

                For Each DBRow In FeatTable.Rows
                    KeepIt = True

                    ' The stored integer is converted to the enum as is, so a value with no named
                    ' member still becomes an FType.
                    FType = CInt(DBRow.Item("FeatType"))
                    FeatState = CBool(DBRow.Item("FeatState"))

                    'Check for reasons to exclude this row
                    If KeepIt Then
                        ' Unknown rows are dropped only when SupportedOnly is True. Otherwise they
                        ' are returned like any other type.
                        If SupportedOnly AndAlso ((FType = DeviceEnums.FeatureTypes.Unknown) Or (Not FeatState)) Then KeepIt = False
                    End If

                    'Should this definition be included in results?
                    If KeepIt Then
                        NewItem = New FeatureItem(FType)
                        NewItem.FeatState = FeatState
                        NewItem.FeatData = CInt(DBRow.Item("FeatData"))
                        NewItem.FeatString = CStr(DBRow.Item("FeatString"))
                        FeatSet.Add(NewItem)
                    End If
                Next
            End Using

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function Features_GetMultiSet(ByRef FeatSets As Dictionary(Of String, FeatureSet),
                                            Optional ByVal LimitTypes As List(Of DeviceEnums.FeatureTypes) = Nothing,
                                            Optional ByVal LimitMacs As HashSet(Of String) = Nothing,
                                            Optional ByVal SupportedOnly As Boolean = False) As Boolean
        'Retrieves the features of the devices listed in LimitMacs(), which are of the types listed in LimitTypes()
        'Returns the retrieved features in FeatSets(), where each element in FeatSets is keyed
        ' by the MAC address
        'If SupportedOnly=True, then only features reported as supported by the firmware are returned
        'Returns True if successful, or False if an error occurred
        'Returns True and FeatSets with no elements if no matching features were found
        Dim sqlCmd, ConditionClause As String
        Dim Success, KeepIt, FeatState As Boolean
        Dim DBRow As DataRow
        Dim MacNum As String
        Dim NewItem As FeatureItem
        Dim FType As DeviceEnums.FeatureTypes
        Dim TypeIDs As List(Of Integer)
        Dim WhereStr As String

        Try
            Success = True
            FeatSets = New Dictionary(Of String, FeatureSet)
            sqlCmd = "SELECT * FROM FEATURES"
            ' WhereStr starts as " WHERE " and becomes " AND " after the first condition, so each
            ' optional filter can be appended in any combination. With no filters the query has no
            ' WHERE clause.
            WhereStr = " WHERE "

            If SupportedOnly Then
                sqlCmd &= WhereStr & BoolCond("FeatState", True)
                WhereStr = " AND "
            End If
            ' Only a single-MAC limit goes into the SQL. With two or more MACs, every device's
            ' rows are read and the MAC check below filters them in memory.
            If LimitMacs IsNot Nothing AndAlso LimitMacs.Count = 1 Then
                sqlCmd &= WhereStr & "(MacNum='" & FixString(LimitMacs.Single) & "')"
                WhereStr = " AND "

            End If
            If LimitTypes IsNot Nothing AndAlso LimitTypes.Count > 0 Then
                TypeIDs = LimitTypes.ConvertAll(Of Integer)(Function(value) DirectCast(value, Integer))
                ConditionClause = Build_FieldMatchCond("FeatType", TypeIDs)
                sqlCmd &= WhereStr & ConditionClause
                WhereStr = " AND "

            End If
            ' Ordering by MacNum, then FeatType, keeps each device's rows together and adds items
            ' to each set in type order.
            sqlCmd &= " ORDER BY MacNum, FeatType"

            Using FeatTable As DataTable = FillDataTable("FEATURES", sqlCmd)

                For Each DBRow In FeatTable.Rows
                    KeepIt = True

                    MacNum = CStr(DBRow.Item("MacNum"))
                    FType = CInt(DBRow.Item("FeatType"))
                    FeatState = CBool(DBRow.Item("FeatState"))

                    'Check for reasons to exclude this row
                    If KeepIt Then
                        ' As in Features_GetDeviceSet, Unknown and unsupported rows are removed
                        ' only when SupportedOnly is True.
                        If SupportedOnly AndAlso ((FType = DeviceEnums.FeatureTypes.Unknown) Or (Not FeatState)) Then KeepIt = False
                    End If
                    ' This is the only place a multi-MAC limit applies. An empty LimitMacs set
                    ' means no limit at all, not "no devices".
                    If KeepIt AndAlso LimitMacs IsNot Nothing AndAlso LimitMacs.Count > 0 AndAlso
                        Not LimitMacs.Contains(MacNum) Then
                        KeepIt = False
                    End If

                    'Should this definition be included in results?
                    If KeepIt Then
                        NewItem = New FeatureItem(FType)
                        NewItem.FeatState = FeatState
                        NewItem.FeatData = CInt(DBRow.Item("FeatData"))
                        NewItem.FeatString = CStr(DBRow.Item("FeatString"))

                        'Get or create the FeatureSet for the given MAC
                        If Not FeatSets.ContainsKey(MacNum) Then
                            FeatSets.Add(MacNum, New FeatureSet(MacNum))
                        End If
                        FeatSets(MacNum).Add(NewItem)
                    End If
                Next
            End Using

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function Features_GetMultiSupported(ByRef FeatVals As Dictionary(Of String, HashSet(Of DeviceEnums.FeatureTypes)),
                                                Optional ByVal LimitTypes As List(Of DeviceEnums.FeatureTypes) = Nothing,
                                                Optional ByVal LimitMacs As HashSet(Of String) = Nothing) As Boolean
        'Returns a set of feature types that are supported by one or more devices, for each device in LimitMacs(),
        ' or for all devices in the DB if LimitMacs=Nothing or its contents are empty
        'Returns the results in FeatVals(), where each element is keyed by a MAC address, and the
        ' corresponding value is the list of supported feature types
        'If LimitTypes is specified and contains one or more elements, then results are limited
        ' to any supported feature types that are also contained in LimitTypes
        'Returns True if successful, False on error
        'Returns True and FeatVals with no elements if no supported features were found
        Dim sqlCmd, MacNum, ConditionClause As String
        Dim Success, KeepIt, FeatState As Boolean
        Dim FType As DeviceEnums.FeatureTypes
        Dim TypeIDs As List(Of Integer)

        Try
            Success = True
            FeatVals = New Dictionary(Of String, HashSet(Of DeviceEnums.FeatureTypes))
            ' FeatState is always filtered here, so every later condition is appended with " AND
            ' ".
            sqlCmd = "SELECT * FROM FEATURES" &
                    " WHERE " & BoolCond("FeatState", True)

            ' A single MAC is filtered in SQL. Larger sets are checked row by row below.
            If LimitMacs IsNot Nothing AndAlso LimitMacs.Count = 1 Then
                sqlCmd &= " AND (MacNum='" & FixString(LimitMacs.Single) & "')"
            End If
            If LimitTypes IsNot Nothing AndAlso LimitTypes.Count > 0 Then
                TypeIDs = LimitTypes.ConvertAll(Of Integer)(Function(value) DirectCast(value, Integer))
                ConditionClause = Build_FieldMatchCond("FeatType", TypeIDs)
                sqlCmd &= " AND " & ConditionClause
            End If
            sqlCmd &= " ORDER BY MacNum, FeatType"

            Using FeatTable As DataTable = FillDataTable("FEATURES", sqlCmd)
                For Each DBRow As DataRow In FeatTable.Rows
                    KeepIt = True

                    MacNum = CStr(DBRow.Item("MacNum"))
                    FType = CInt(DBRow.Item("FeatType"))
                    FeatState = CBool(DBRow.Item("FeatState"))

                    'Check for reasons to exclude this row
                    If KeepIt AndAlso ((FType = DeviceEnums.FeatureTypes.Unknown) Or (Not FeatState)) Then KeepIt = False

                    If KeepIt AndAlso LimitMacs IsNot Nothing AndAlso LimitMacs.Count > 0 AndAlso
                        Not LimitMacs.Contains(MacNum) Then
                        KeepIt = False
                    End If

                    'Should this definition be included in results?
                    If KeepIt Then
                        'Get or create the FeatureSet for the given MAC
                        If Not FeatVals.ContainsKey(MacNum) Then
                            FeatVals.Add(MacNum, New HashSet(Of DeviceEnums.FeatureTypes))
                        End If
                        ' The HashSet ignores a repeated type for the same MAC, so duplicate rows
                        ' do not produce duplicate entries.
                        FeatVals(MacNum).Add(FType)
                    End If
                Next
            End Using

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

End Class
