' Provides queries over the SCOPEITEMS table, which holds per-scope multicast addresses and ports,
' and reads and writes SECUREBOXES records. Each method builds an SQL string and runs it through
' the host's FillDataTable, ExecuteIntQuery or PerformCommand. Exceptions are written to Trace and
' turned into a default return of 0 or False, or whatever flag had been set before the failure.
' The conflict check combines the count functions and then matches scope entries against group
' multicast fields found in other tables. Box deletion and secure stamping are multi-step
' operations in which a later step runs only when the earlier ones succeeded.
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.DriverEnums
Imports VoipDeviceInfo.AttributeEnums
Imports VoipDeviceInfo.RuleEnums
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataItems

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "SCOPIEITEMS Table Read Functions"

#Region "Summary Functions"

    ''' <summary>
    ''' With SplitByScope, each half lists distinct (ScopeID, value) pairs and UNION ALL keeps rows
    ''' repeated across the halves. An address used by two scopes, or held in both Address1 and
    ''' Address2 of one scope, is therefore counted more than once. Without it, UNION reduces both
    ''' columns to one set of distinct addresses. Example: scope 1 has Address1 A and scope 2 has
    ''' Address2 A, which gives 2 when split and 1 when not. Empty addresses are skipped either way.
    ''' </summary>
    Public Function ScopeItems_GetNumAddresses(ByVal SplitByScope As Boolean) As Integer
        ' Assigning Nothing to an Integer gives 0, so a failed query returns 0.
        Dim NumRecs As Integer = Nothing
        Dim SelQuery As String
        Try
            If SplitByScope Then
                SelQuery = "SELECT DISTINCT ScopeID, Address1 AS Item FROM SCOPEITEMS WHERE (Address1 <> '') " & _
                        "UNION ALL " & _
                        "SELECT DISTINCT ScopeID, Address2 AS Item FROM SCOPEITEMS WHERE (Address2 <> '')"
            Else
                SelQuery = "SELECT DISTINCT Address1 AS Item FROM SCOPEITEMS WHERE (Address1 <> '') " & _
                        "UNION " & _
                        "SELECT DISTINCT Address2 AS Item FROM SCOPEITEMS WHERE (Address2 <> '')"
            End If

            ' The count is the number of rows the query returns, because the SQL itself does not
            ' aggregate.
            Using TestDt As DataTable = FillDataTable("SCOPEITEMS", SelQuery)
                NumRecs = TestDt.Rows.Count
            End Using
            Return NumRecs
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return NumRecs
        End Try
    End Function
    ''' <summary>
    ''' Same split/unsplit counting as the address version, but for Port1 and Port2. A port of 0 or
    ''' less is treated as unset and is not counted.
    ''' </summary>
    Public Function ScopeItems_GetNumPorts(ByVal SplitByScope As Boolean) As Integer
        Dim NumRecs As Integer = Nothing
        Dim SelQuery As String
        Try
            If SplitByScope Then
                SelQuery = "SELECT DISTINCT ScopeID, Port1 AS Item FROM SCOPEITEMS WHERE (Port1 > 0) " & _
                        "UNION ALL " & _
                        "SELECT DISTINCT ScopeID, Port2 AS Item FROM SCOPEITEMS WHERE (Port2 > 0)"
            Else
                SelQuery = "SELECT DISTINCT Port1 AS Item FROM SCOPEITEMS WHERE (Port1 > 0) " & _
                        "UNION " & _
                        "SELECT DISTINCT Port2 AS Item FROM SCOPEITEMS WHERE (Port2 > 0)"
            End If

            Using TestDt As DataTable = FillDataTable("SCOPEITEMS", SelQuery)
                NumRecs = TestDt.Rows.Count
            End Using
            Return NumRecs
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return NumRecs
        End Try
    End Function
    ''' <summary>
    ''' Counts distinct ScopeID values, that is, scopes with at least one row, rather than rows.
    ''' </summary>
    Public Function ScopeItems_GetNumItems() As Integer
        Dim NumRecs As Integer = Nothing
        Dim SelQuery As String
        Try
            SelQuery = "SELECT COUNT(*) FROM (SELECT DISTINCT ScopeID FROM SCOPEITEMS)"
            NumRecs = ExecuteIntQuery(SelQuery)
            Return NumRecs
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return NumRecs
        End Try
    End Function
    ''' <summary>
    ''' Counts raw rows, including several rows that share one ScopeID.
    ''' </summary>
    Public Function ScopeItems_GetNumRecords() As Integer
        Dim NumRecs As Integer = Nothing
        Dim SelQuery As String
        Try
            SelQuery = "SELECT COUNT(*) FROM SCOPEITEMS"
            NumRecs = ExecuteIntQuery(SelQuery)
            Return NumRecs
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return NumRecs
        End Try
    End Function
    Public Function ScopeItems_IDInUse(ByVal ScopeID As Integer) As Boolean
        Dim InUse As Boolean = Nothing
        Dim SelQuery As String
        Dim ItemCount As Integer
        Try
            InUse = False
            ' A ScopeID of zero or less is never queried and is reported as not in use.
            If ScopeID > 0 Then
                SelQuery = "SELECT COUNT(*) FROM SCOPEITEMS WHERE (ScopeID=" & ScopeID & ")"
                ItemCount = ExecuteIntQuery(SelQuery)
                If ItemCount > 0 Then InUse = True
            End If
            Return InUse
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return InUse
        End Try
    End Function

    ''' <summary>
    ''' Returns True when another SCOPEITEMS row already uses the address in either address column.
    ''' An empty address returns False without querying.
    ''' </summary>
    Public Function ScopeItems_MulticastAddrInUse(ByVal MulticastAddr As String, ByVal ExcludeScopeID As Integer) As Boolean
        Dim InUse As Boolean = Nothing
        Dim SelQuery As String
        Dim ItemCount As Integer
        Try
            InUse = False
            If Len(MulticastAddr) > 0 Then
                SelQuery = "SELECT COUNT(*) FROM SCOPEITEMS WHERE ((Address1='" & FixString(MulticastAddr) & "') OR (Address2='" & FixString(MulticastAddr) & "'))"

                ' The two address tests are wrapped together in parentheses, so this exclusion
                ' applies to both of them. Passing the scope being edited keeps it from
                ' conflicting with itself. A value of zero or less disables the exclusion.
                If ExcludeScopeID > 0 Then SelQuery &= " AND (ScopeID <> " & ExcludeScopeID & ")"

                ItemCount = ExecuteIntQuery(SelQuery)
                If ItemCount > 0 Then InUse = True
            End If
            Return InUse
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return InUse
        End Try
    End Function
    ''' <summary>
    ''' Returns True at the first kind of conflict found. First it checks duplicates among scope
    ''' addresses, then duplicates among scope ports. Finally it checks whether any scope address or
    ''' port also appears in a group-multicast field of another table. A failure partway through
    ''' returns whatever was found up to that point.
    ''' </summary>
    Public Function ScopeItems_MulticastConflictsExist() As Boolean
        Dim ConflictExists As Boolean = Nothing
        Dim NumAddr, NumPorts As Integer
        Dim SelQuery As String
        Dim ItemCount As Integer

        Dim AddrPortList As List(Of AddrPortStyles)
        Dim AllItemList As List(Of TableFieldItem) = Nothing

        Try
            ConflictExists = False

            'Step 1: See if there are any multicast items to verify
            If ScopeItems_GetNumItems() <= 0 Then Return ConflictExists

            'Step 2: Make sure all the multicast items are unique
            If Not ConflictExists Then
                ' Any address shared between scopes, or between a scope's two address slots, makes
                ' the split count larger. Example: scopes 1 and 2 both use A, so the unsplit count
                ' is 1 and the split count is 2, which is a conflict.
                NumAddr = ScopeItems_GetNumAddresses(False)
                ItemCount = ScopeItems_GetNumAddresses(True)
                If NumAddr <> ItemCount Then ConflictExists = True
            End If

            If Not ConflictExists Then
                ' Same comparison for ports. It only runs when no address duplicate was found.
                NumPorts = ScopeItems_GetNumPorts(False)
                ItemCount = ScopeItems_GetNumPorts(True)
                If NumPorts <> ItemCount Then ConflictExists = True
            End If

            If Not ConflictExists Then
                'Step 3: See if the multicast items conflict with
                '        normal multicast addresses and ports
                AddrPortList = New List(Of AddrPortStyles)
                ' Only fields of the GroupMulticast style are collected for the cross-table
                ' comparison.
                AddrPortList.Add(AddrPortStyles.GroupMulticast)

                ' Pass 1 compares addresses and pass 2 compares ports. AllItemList is reset so a
                ' Nothing result from one getter is not confused with the previous pass's list.
                For i As Integer = 1 To 2
                    AllItemList = Nothing

                    If i = 1 Then
                        AllItemList = GetAllAddressFields(AddrPortList)
                    Else
                        AllItemList = GetAllPortFields(AddrPortList)
                    End If

                    If AllItemList IsNot Nothing Then
                        For Each FldItem As TableFieldItem In AllItemList
                            If i = 1 Then
                                ' Counts scope rows whose non-empty address appears anywhere in
                                ' the collected column. The field and table names come from the
                                ' TableFieldItem and are placed into the SQL unquoted.
                                SelQuery = "SELECT COUNT(*) FROM SCOPEITEMS WHERE ((Address1 <> '') AND (Address1 IN (SELECT DISTINCT " & FldItem.FieldName & " FROM " & FldItem.TableName & "))) OR ((Address2 <> '') AND (Address2 IN (SELECT DISTINCT " & FldItem.FieldName & " FROM " & FldItem.TableName & ")))"
                            Else
                                ' Port version of the same test. Ports of 0 or less are excluded
                                ' so unset ports never match.
                                SelQuery = "SELECT COUNT(*) FROM SCOPEITEMS WHERE ((Port1 > 0) AND (Port1 IN (SELECT DISTINCT " & FldItem.FieldName & " FROM " & FldItem.TableName & "))) OR ((Port2 > 0) AND (Port2 IN (SELECT DISTINCT " & FldItem.FieldName & " FROM " & FldItem.TableName & ")))"
                            End If
                            ItemCount = ExecuteIntQuery(SelQuery)

                            If ItemCount > 0 Then
                                ConflictExists = True
                                ' Leaves only the inner field loop. The check on the next
                                ' enclosing level then leaves the pass loop.
                                Exit For
                            End If
                        Next
                    End If

                    If ConflictExists Then Exit For
                Next
            End If

            Return ConflictExists
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ConflictExists
        End Try
    End Function
    ''' <summary>
    ''' Port counterpart of ScopeItems_MulticastAddrInUse, with the same exclusion rule. A port of
    ''' zero or less returns False without a query.
    ''' </summary>
    Public Function ScopeItems_MulticastPortInUse(ByVal MulticastPort As Integer, ByVal ExcludeScopeID As Integer) As Boolean
        Dim InUse As Boolean = Nothing
        Dim SelQuery As String
        Dim ItemCount As Integer
        Try
            InUse = False
            If MulticastPort > 0 Then
                ' The two port tests are parenthesized together so that the exclusion appended
                ' below applies to both of them.
                SelQuery = "SELECT COUNT(*) FROM SCOPEITEMS WHERE ((Port1=" & MulticastPort & ") OR (Port2=" & MulticastPort & "))"

                If ExcludeScopeID > 0 Then SelQuery &= " AND (ScopeID <> " & ExcludeScopeID & ")"

                ItemCount = ExecuteIntQuery(SelQuery)
                If ItemCount > 0 Then InUse = True
            End If
            Return InUse
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return InUse
        End Try
    End Function

#End Region

#End Region

#Region "SECUREBOXES Table Write Functions"

    ''' <summary>
    ''' Removes a box together with its secure data, in a fixed order: security check, clearing the
    ''' device's secure port maps, deleting the SECUREBOXES row, then SecureIDS_DeleteUnused. Each
    ''' later step runs only while SuccessFlag is still True. RecsChanged reports whether any step
    ''' actually altered records.
    ''' </summary>
    Public Function SecureBoxes_DeleteBox(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim SuccessFlag As Boolean
        Dim DelQuery As String
        Dim Success As Boolean = Nothing
        Try
            SuccessFlag = True
            RecsChanged = False

            'Step 1: Determine if the secure system is active
            '        It is only active if secure system is enabled
            '        and the secure system activation stamp has been set
            If Not SecureSystem_GetUseSecurity(Success) Then SuccessFlag = False

            ' When the ByRef flag from the security lookup comes back False, nothing is deleted.
            ' The method then returns SuccessFlag, which is False only if the lookup itself
            ' failed.
            If Not Success Then
                Return SuccessFlag
            End If

            'Step 2: Clear all the secure maps for the device
            If SuccessFlag Then
                ' The ByRef Success from this call, not the return value, tells whether any maps
                ' were actually cleared.
                If Not SecurePorts_ClearDeviceMaps(MacNum, False, Success) Then
                    SuccessFlag = False
                Else
                    If Success Then RecsChanged = True
                End If
            End If

            'Step 3: Delete record from the secureboxes table
            If SuccessFlag Then
                DelQuery = "DELETE FROM SECUREBOXES WHERE (MacNum='" & FixString(MacNum) & "')"
                ' PerformCommand's result is taken as the number of affected rows, so only a real
                ' deletion marks RecsChanged.
                If PerformCommand(DelQuery) > 0 Then RecsChanged = True
            End If

            'Step 4: Clear unused secure ide records
            If SuccessFlag Then
                ' Runs last, after the maps and the box row have been removed. Its ByRef flag
                ' marks RecsChanged when it removed anything.
                If Not SecureIDS_DeleteUnused(Success) Then
                    SuccessFlag = False
                Else
                    If Success Then RecsChanged = True
                End If
            End If

            Return SuccessFlag
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' RecsChanged may already be True here when an earlier step committed changes before
            ' the exception.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes only the SECUREBOXES row, with no security check and no map or secure ID cleanup. It
    ''' returns True even when no row matched, and RecsRemoved tells whether one did.
    ''' </summary>
    Public Function SecureBoxes_DeleteMain(ByVal MacNum As String, ByRef RecsRemoved As Boolean) As Boolean
        Dim DelQuery As String
        Try
            RecsRemoved = False

            'Step 1: Remove the secureboxes record
            DelQuery = "DELETE FROM SECUREBOXES WHERE (MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(DelQuery) > 0 Then RecsRemoved = True

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    Public Function SecureBoxes_GetMissingRecs(ByVal ItemMac As String, ByRef SecRecs As List(Of dbSecureBox)) As Boolean
        Dim SelQuery As String, oRow As DataRow
        Dim NewRec As dbSecureBox
        Dim Success As Boolean = Nothing
        Try
            Success = False
            SecRecs = New List(Of dbSecureBox)

            ' A box counts as missing when it has no BOXES row or its scan state is
            ' StateIgnored. The OR is wrapped in parentheses so the MAC filter below applies to
            ' both cases.
            SelQuery = "SELECT A.* FROM SECUREBOXES AS A LEFT OUTER JOIN BOXES AS B ON A.MacNum=B.MacNum " & _
                    "WHERE ((B.MacNum IS Null) OR (B.ScanState=" & ScanStates.StateIgnored & ")) "
            ' An empty ItemMac leaves the filter off, so every missing box is returned.
            If Len(ItemMac) > 0 Then
                SelQuery &= "AND (A.MacNum='" & FixString(ItemMac) & "') "
            End If
            SelQuery &= "ORDER BY A.MacNum"

            Using SelDt As DataTable = FillDataTable("SECUREBOXES", SelQuery)
                For Each oRow In SelDt.Rows
                    NewRec = New dbSecureBox()

                    ' Columns are assigned through implicit conversion, so a DBNull value in a
                    ' string or numeric field throws. That exception is handled by the Catch and
                    ' the Finally.
                    NewRec.MacNum = oRow.Item("MacNum")
                    NewRec.BoxName = oRow.Item("BoxName")
                    NewRec.DevType = oRow.Item("DevType")
                    NewRec.SoftwareMajor = oRow.Item("SoftwareMajor")
                    NewRec.SoftwareMinor = oRow.Item("SoftwareMinor")
                    NewRec.SoftwareBuild = oRow.Item("SoftwareBuild")
                    NewRec.SecureStamp = oRow.Item("SecureStamp")
                    NewRec.ActiveStamp = oRow.Item("ActiveStamp")

                    SecRecs.Add(NewRec)
                Next

                Success = True
            End Using

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        Finally
            ' Clearing on failure means a caller never receives a partially filled list. SecRecs
            ' is created before the query, so it is never Nothing here.
            If Not Success Then SecRecs.Clear()
        End Try
    End Function
    ''' <summary>
    ''' Fills SecRec from the first matching row only. When no row matches, SecRec is left as passed
    ''' in and False is returned.
    ''' </summary>
    Public Function SecureBoxes_GetItem(ByVal MacNum As String, ByRef SecRec As dbSecureBox) As Boolean
        Dim SelQuery As String, oRow As DataRow
        Dim Success As Boolean = Nothing
        Try
            Success = False
            SelQuery = "SELECT * FROM SECUREBOXES WHERE (MacNum='" & FixString(MacNum) & "')"
            Using SelDt As DataTable = FillDataTable("SECUREBOXES", SelQuery)
                If SelDt.Rows.Count > 0 Then
                    oRow = SelDt.Rows(0)

                    SecRec = New dbSecureBox()

                    SecRec.MacNum = oRow.Item("MacNum")
                    SecRec.BoxName = oRow.Item("BoxName")
                    SecRec.DevType = oRow.Item("DevType")
                    SecRec.SoftwareMajor = oRow.Item("SoftwareMajor")
                    SecRec.SoftwareMinor = oRow.Item("SoftwareMinor")
                    SecRec.SoftwareBuild = oRow.Item("SoftwareBuild")
                    SecRec.SecureStamp = oRow.Item("SecureStamp")
                    SecRec.ActiveStamp = oRow.Item("ActiveStamp")

                    Success = True
                End If
            End Using

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function
    ''' <summary>
    ''' Returns boxes keyed by MacNum. A Nothing or empty ItemMacs means every box; otherwise only
    ''' the listed MACs are kept.
    ''' </summary>
    Public Function SecureBoxes_GetAll(ByVal ItemMacs As HashSet(Of String), ByRef SecRecs As Dictionary(Of String, dbSecureBox)) As Boolean
        Dim SelQuery As String, oRow As DataRow
        Dim CheckMac As String
        Dim NewRec As dbSecureBox
        Dim Success As Boolean = Nothing, AddFlag As Boolean
        Try
            Success = False
            SecRecs = New Dictionary(Of String, dbSecureBox)

            SelQuery = "SELECT * FROM SECUREBOXES ORDER BY MacNum"
            Using SelDt As DataTable = FillDataTable("SECUREBOXES", SelQuery)
                For Each oRow In SelDt.Rows
                    AddFlag = True

                    CheckMac = oRow.Item("MacNum")

                    If ItemMacs IsNot Nothing Then
                        ' Filtering is done in memory after the full table has been read, not in
                        ' the SQL.
                        If ItemMacs.Count > 0 AndAlso Not ItemMacs.Contains(CheckMac) Then AddFlag = False
                    End If

                    If AddFlag Then
                        NewRec = New dbSecureBox()

                        NewRec.MacNum = CheckMac
                        NewRec.BoxName = oRow.Item("BoxName")
                        NewRec.DevType = oRow.Item("DevType")
                        NewRec.SoftwareMajor = oRow.Item("SoftwareMajor")
                        NewRec.SoftwareMinor = oRow.Item("SoftwareMinor")
                        NewRec.SoftwareBuild = oRow.Item("SoftwareBuild")
                        NewRec.SecureStamp = oRow.Item("SecureStamp")
                        NewRec.ActiveStamp = oRow.Item("ActiveStamp")

                        ' Dictionary.Add throws on a repeated MacNum. That sends control to the
                        ' Catch, and the Finally then empties the whole result.
                        SecRecs.Add(CheckMac, NewRec)
                    End If
                Next

                Success = True
            End Using

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        Finally
            If Not Success Then SecRecs.Clear()
        End Try
    End Function
    ''' <summary>
    ''' Uses the same missing-box test as SecureBoxes_GetMissingRecs without the MAC filter. Returns
    ''' True when at least one such box exists.
    ''' </summary>
    Public Function SecureBoxes_MissingRecsExist() As Boolean
        Dim SelQuery As String
        Dim NumRecs As Integer
        Dim IsAvailable As Boolean = Nothing
        Try
            IsAvailable = False

            SelQuery = "SELECT COUNT(*) FROM (SELECT A.MacNum FROM SECUREBOXES AS A LEFT OUTER JOIN BOXES AS B ON A.MacNum=B.MacNum " & _
                "WHERE (B.MacNum IS Null) OR (B.ScanState=" & ScanStates.StateIgnored & "))"
            NumRecs = ExecuteIntQuery(SelQuery)

            If NumRecs > 0 Then IsAvailable = True
            Return IsAvailable
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return IsAvailable
        End Try
    End Function
    ''' <summary>
    ''' Returns True whether or not a row with that MacNum exists. Only an exception returns False.
    ''' </summary>
    Public Function SecureBoxes_SetActiveStamp(ByVal MacNum As String, ByVal SecureStamp As String) As Boolean
        Dim UpdQuery As String
        Try
            UpdQuery = "UPDATE SECUREBOXES SET ActiveStamp='" & FixString(SecureStamp) & "' " & _
                       "WHERE (MacNum='" & FixString(MacNum) & "')"

            PerformCommand(UpdQuery)

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Passes an empty stamp so the full overload builds a new one.
    ''' </summary>
    Public Function SecureBoxes_SetSecureStamp(ByVal CondType As DevConditionTypes) As Boolean
        Dim Success As Boolean = Nothing
        Try
            Success = False
            Success = SecureBoxes_SetSecureStamp(CondType, "")
            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function
    ''' <summary>
    ''' Stamps every SECUREBOXES row that matches the device condition built for CondType. For the
    ''' two "latest" secure condition types, it also stamps boxes that have any row in the related
    ''' secure table.
    ''' </summary>
    Public Function SecureBoxes_SetSecureStamp(ByVal CondType As DevConditionTypes, ByVal SecureStamp As String) As Boolean
        Dim UpdQuery As String
        Dim TableName As String = ""
        Dim DevStr As String = ""
        Dim CondStr As String = ""
        Dim TableCond As String = ""
        Dim Success As Boolean = Nothing
        Try
            Success = False

            'Step 1: Standardize inputs
            If Len(SecureStamp) = 0 Then SecureStamp = Build_SecureStamp()

            'Step 2: Build device condition string
            Dim DevCondObj As New DevConditionParams("SECUREBOXES", CondType)
            ' DevConds_Build receives empty tool-version field names for this table.
            DevCondObj.ToolMajorField = ""
            DevCondObj.ToolMinorField = ""

            DevStr = DevConds_Build(DevCondObj)

            ' SecureNetaxPortsLatest adds boxes that have rows in SECURECHANNELS, and
            ' SecureNetaxLatest adds boxes that have rows in SECUREPORTS. Other types add no extra
            ' condition.
            If CondType = DevConditionTypes.SecureNetaxPortsLatest Then
                TableName = "SECURECHANNELS"
            ElseIf CondType = DevConditionTypes.SecureNetaxLatest Then
                TableName = "SECUREPORTS"
            End If

            If Len(TableName) > 0 Then
                TableCond = "(EXISTS (" & _
                                "SELECT B.MacNum FROM " & TableName & " AS B " & _
                                "WHERE (B.MacNum=SECUREBOXES.MacNum)" & _
                            "))"
            End If

            'Step 3: Perform the update
            If DevStr.Length > 0 And Len(SecureStamp) > 0 Then
                ' Runs only when the device condition is non-empty, so an empty condition returns
                ' False instead of stamping every row.
                UpdQuery = "UPDATE SECUREBOXES SET SecureStamp='" & FixString(SecureStamp) & "' " & _
                           "WHERE " & DevStr

                ' The extra condition is joined with OR, so a box matching either test receives
                ' the stamp.
                If Len(TableCond) > 0 Then UpdQuery &= " OR " & TableCond

                PerformCommand(UpdQuery)

                Success = True
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function
    ''' <summary>
    ''' Passes an empty stamp so the next overload builds a fresh one for this single box.
    ''' </summary>
    Public Function SecureBoxes_SetSecureStamp(ByVal MacNum As String) As Boolean
        Dim Success As Boolean = Nothing
        Try
            Success = False
            Success = SecureBoxes_SetSecureStamp(MacNum, "")
            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function
    ''' <summary>
    ''' Returns True after the update even when no row matched the MAC.
    ''' </summary>
    Public Function SecureBoxes_SetSecureStamp(ByVal MacNum As String, ByVal SecureStamp As String) As Boolean
        Dim UpdQuery As String
        Dim Success As Boolean = Nothing
        Try
            Success = False

            'Step 1: Standardize inputs
            If Len(SecureStamp) = 0 Then SecureStamp = Build_SecureStamp()

            'Step 2: Perform the update
            If Len(SecureStamp) > 0 Then
                UpdQuery = "UPDATE SECUREBOXES SET SecureStamp='" & FixString(SecureStamp) & "' " & _
                           "WHERE (MacNum='" & FixString(MacNum) & "')"

                PerformCommand(UpdQuery)

                Success = True
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function
    ''' <summary>
    ''' Passes an empty stamp so the list overload builds one shared stamp.
    ''' </summary>
    Public Function SecureBoxes_SetSecureStamp(ByVal MacList As IEnumerable(Of String)) As Boolean
        Dim Success As Boolean = Nothing
        Try
            Success = False
            Success = SecureBoxes_SetSecureStamp(MacList, "")
            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function
    ''' <summary>
    ''' The stamp is built once before the loop, so every MAC in the list gets the same value. A
    ''' Nothing or empty list returns True without any update. The loop continues after a failed
    ''' MAC, and the result is True only if every call succeeded.
    ''' </summary>
    Public Function SecureBoxes_SetSecureStamp(ByVal MacList As IEnumerable(Of String), ByVal SecureStamp As String) As Boolean
        Dim MacNum As String, Success As Boolean
        Try
            Success = True

            If MacList IsNot Nothing AndAlso MacList.Count > 0 Then
                If Len(SecureStamp) = 0 Then SecureStamp = Build_SecureStamp()

                For Each MacNum In MacList
                    If Not SecureBoxes_SetSecureStamp(MacNum, SecureStamp) Then Success = False
                Next
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

End Class
