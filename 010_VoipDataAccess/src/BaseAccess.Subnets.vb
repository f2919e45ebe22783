Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Subnet Management"

    'Return all subnets in the database
    '   
    Public Function Subnets_GetAll(ByRef SubnetRecs As List(Of DataItems.dbSubnet), _
                                ByVal ActiveOnly As Boolean, ByVal SortType As VoipDeviceInfo.DeviceEnums.SubnetSortTypes) As Boolean

        Try

            'Initialize
            Subnets_GetAll = True
            SubnetRecs = New List(Of DataItems.dbSubnet)

            'Construct SQL
            Dim SqlText As String = "SELECT * FROM SUBNETS"
            If ActiveOnly Then SqlText &= " WHERE " & DataSupport.MiscSupport.BoolCond("Active", True)

            SqlText &= " ORDER BY "
            ' Any sort type other than Description falls back to sequence order.
            If SortType = VoipDeviceInfo.DeviceEnums.SubnetSortTypes.Description Then
                SqlText &= "Description, SeqNum, CIDR"
            Else
                SqlText &= "SeqNum, CIDR, Description"
            End If

            'Get data set
            Using dtbl As DataTable = FillDataTable("SUBNETS", SqlText)

                'Put data rows into scope records
                For Each drow As DataRow In dtbl.Rows
                    Dim item As New DataItems.dbSubnet
                    If Subnets_GetRowValues(drow, item) Then
                        SubnetRecs.Add(item)
                    Else
                        ' A bad row does not stop the loop; the list is emptied in Finally once
                        ' the loop ends.
                        Subnets_GetAll = False
                    End If
                Next
            End Using

        Catch excp As Exception
            Subnets_GetAll = False
            Trace.WriteLine(excp.ToString)
        Finally
            ' This also runs after the Catch, so the caller gets either every row or an empty
            ' list, never a partial one.
            If Not Subnets_GetAll Then SubnetRecs.Clear()
        End Try

    End Function

    'Return subnets in the database suitable for the subnet IP address lookup functions
    '   
    Public Function Subnets_GetAllForLookup(ByRef SubnetRecs As List(Of DataItems.dbSubnet), ByVal ActiveOnly As Boolean) As Boolean

        Try

            'Initialize
            Subnets_GetAllForLookup = True
            SubnetRecs = New List(Of DataItems.dbSubnet)

            'Construct SQL
            Dim SqlText As String = "SELECT * FROM SUBNETS"
            If ActiveOnly Then SqlText &= " WHERE " & DataSupport.MiscSupport.BoolCond("Active", True)
            ' Highest CIDR first, then highest sequence numbers. This order is the only thing that
            ' sets this list apart from Subnets_GetAll.
            SqlText &= " ORDER BY CIDR DESC, SeqNum DESC, LegacySeqNum DESC"

            'Get data set
            Using dtbl As DataTable = FillDataTable("SUBNETS", SqlText)

                'Put data rows into scope records
                For Each drow As DataRow In dtbl.Rows
                    Dim item As New DataItems.dbSubnet
                    If Subnets_GetRowValues(drow, item) Then
                        SubnetRecs.Add(item)
                    Else
                        Subnets_GetAllForLookup = False
                    End If
                Next
            End Using

        Catch excp As Exception
            Subnets_GetAllForLookup = False
            Trace.WriteLine(excp.ToString)
        Finally
            ' Same all-or-nothing rule as Subnets_GetAll.
            If Not Subnets_GetAllForLookup Then SubnetRecs.Clear()
        End Try

    End Function

    'Return all subnets with at least one defined range marked as active for scan
    '   
    Public Function Subnets_GetAllForScan(ByRef SubnetRecs As List(Of DataItems.dbSubnet)) As Boolean
        Try

            'Initialize
            Subnets_GetAllForScan = True
            SubnetRecs = New List(Of DataItems.dbSubnet)
            Dim Ranges As List(Of DataItems.dbIPRange) = Nothing

            'Construct SQL to subnets that have at least one defined and active range
            Dim SqlText As String = "SELECT A.* FROM SUBNETS AS A WHERE " _
                                        & "(" & DataSupport.MiscSupport.BoolCond("A.ScanPrimary", True) _
                                        & " OR " & DataSupport.MiscSupport.BoolCond("A.ScanSecondary", True) _
                                        & " OR " & DataSupport.MiscSupport.BoolCond("A.ScanRouter", True) _
                                        & ") AND " _
                                        & DataSupport.MiscSupport.BoolCond("A.Active", True) _
                                        & " AND (EXISTS (SELECT B.SubnetID FROM IPRANGES AS B WHERE B.SubnetID=A.SubnetID)) " _
                                        & "ORDER BY A.SeqNum"

            'Get data set
            Using dtbl As DataTable = FillDataTable("SUBNETS", SqlText)


                'Put data rows into scope records
                For Each drow As DataRow In dtbl.Rows
                    ' Reset on each pass so the check below can never see the previous subnet's
                    ' range list.
                    Ranges = Nothing
                    Dim item As New DataItems.dbSubnet
                    If Not Subnets_GetRowValues(drow, item) Then
                        ' Unlike the other list functions, failed rows are only left out. The rest
                        ' are still returned, and the False result tells the caller something was
                        ' dropped.
                        Subnets_GetAllForScan = False
                    ElseIf Not item.ComputeAddressValues Then
                        Subnets_GetAllForScan = False
                    ElseIf Not IPRanges_GetAll(item.SubnetID, Ranges) Then
                        Subnets_GetAllForScan = False
                    ElseIf (Ranges IsNot Nothing AndAlso Ranges.Count > 0) Then
                        item.DefinedRanges = Ranges
                        SubnetRecs.Add(item)
                    End If
                Next
            End Using

        Catch excp As Exception
            Subnets_GetAllForScan = False
            Trace.WriteLine(excp.ToString)
        End Try
    End Function

    'Fill the subnet record from values stored in the database using the supplied key.
    'Returns true on success. 
    '   
    Public Function Subnets_GetItem(ByRef SubnetRec As DataItems.dbSubnet, ByVal SubnetID As Integer) As Boolean

        Try

            'Set up command
            Subnets_GetItem = False
            Dim sqltext = "SELECT * FROM SUBNETS WHERE (SubnetID=" & SubnetID & ")"

            Using dtbl As DataTable = FillDataTable("SUBNETS", sqltext)

                'Put values into current scope record
                If dtbl.Rows.Count <= 0 Then Exit Function
                Dim drow As DataRow = dtbl.Rows(0)
                ' A fresh record replaces the caller's before filling, so a failed fill still
                ' hands back a new, partly filled record along with False.
                SubnetRec = New DataItems.dbSubnet

                If Not Subnets_GetRowValues(drow, SubnetRec) Then Exit Function
            End Using

            'We succeeded
            Subnets_GetItem = True

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
        End Try

    End Function

    'Return the next valid subnet ID for a new definition 
    '   
    Public Function Subnets_GetNextID() As Integer

        Try

            'Set up command
            Subnets_GetNextID = 0
            Dim sqltext = "SELECT SubnetID FROM SUBNETS WHERE SubnetID=1"
            Dim LowestID As Integer

            'If 1 is not currently used we return it 
            LowestID = ExecuteIntQuery(sqltext)
            ' A zero result means no row holds ID 1, so 1 is handed out first even when higher IDs
            ' exist.
            If LowestID = 0 Then
                Subnets_GetNextID = 1
                Exit Function
            End If

            'Find the lowest ID that is not followed by the next ID
            sqltext = "SELECT A.SubnetID FROM SUBNETS AS A WHERE NOT EXISTS (SELECT B.SubnetID FROM SUBNETS AS B WHERE (B.SubnetID=(A.SubnetID + 1))) ORDER BY A.SubnetID"
            ' Any row A whose successor A+1 is absent ends a run of used IDs. Sorted ascending,
            ' the first such row is the one used. With IDs 1, 2, 3 and 5 the rows are 3 and 5, so
            ' 4 is returned. With 1, 2 and 3 the result is also 4.
            LowestID = ExecuteIntQuery(sqltext)
            ' A zero result, from an empty reply or a failed query, leaves the return value at 0.
            ' This function never hands out 0 as an ID.
            If LowestID >= 1 Then Subnets_GetNextID = (LowestID + 1)

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
        End Try

    End Function

    'Returns the number of subnets in the table 
    '   
    Public Function Subnets_GetNum() As Integer
        Try

            'Set up command
            Subnets_GetNum = 0
            ' A failed query also returns 0, the same as an empty table.
            Dim sqltext As String = "SELECT COUNT(*) FROM SUBNETS"

            'Return the count
            Subnets_GetNum = ExecuteIntQuery(sqltext)

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
        End Try
    End Function

    'Removes legacy subnet items 
    '   
    Public Function Subnets_RemoveLegacyData(ByVal SubnetID As Integer) As Boolean
        Try

            'Set up command
            Subnets_RemoveLegacyData = False
            ' Legacy fields become empty strings, not NULL. False means no row had this ID.
            Dim sqltext = "UPDATE SUBNETS SET LegacySubnet='', LegacySeqNum='' WHERE SubnetID=" & SubnetID

            'Execute command
            If PerformCommand(sqltext) > 0 Then Subnets_RemoveLegacyData = True

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
        End Try

    End Function

    'Set the active state in the database 
    '   
    Public Function Subnets_SetActiveState(ByVal SubnetID As Integer, ByVal Active As Boolean, ByRef RecsChanged As Boolean) As Boolean

        Try

            'Initialize
            RecsChanged = False

            'Update the record
            Dim sqltext As String _
                    = "UPDATE SUBNETS SET Active=" & DataSupport.MiscSupport.FixBool(Active) _
                    & " WHERE (SubnetID=" & SubnetID & ") AND " & DataSupport.MiscSupport.BoolCond("Active", Not Active)

            'Check result
            If (PerformCommand(sqltext) > 0) Then RecsChanged = True
            ' True even when no row changed, because the subnet was already in that state or the
            ' ID is unknown. Only an exception gives False.
            Subnets_SetActiveState = True

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
            Subnets_SetActiveState = False
        End Try

    End Function

    'Update a scan port flag for a subnet and optionally synch the flag for all defined ranges.
    'Returns true on success.
    '   
    Public Function Subnets_UpdateScanPort(ByVal SubnetID As Integer, ByVal PortType As VoipDeviceInfo.DeviceEnums.SetupPortTypes, ByVal ScanFlag As Boolean, ByVal SynchRanges As Boolean) As Boolean
        Try

            'Initialize
            Subnets_UpdateScanPort = False

            'Identify the field to be updated
            Dim FieldName As String
            Select Case PortType
                Case VoipDeviceInfo.DeviceEnums.SetupPortTypes.Primary
                    FieldName = "ScanPrimary"
                Case VoipDeviceInfo.DeviceEnums.SetupPortTypes.Secondary
                    FieldName = "ScanSecondary"
                Case VoipDeviceInfo.DeviceEnums.SetupPortTypes.Router
                    FieldName = "ScanRouter"
                Case Else
                    ' An unrecognised port type returns False before anything is written.
                    Return False
            End Select

            'Prepare the SQL
            Dim SqlTemplate As String = "UPDATE {0} SET {1}=" & DataSupport.MiscSupport.FixBool(ScanFlag) _
                                            & " WHERE SubnetID=" & SubnetID

            'Update the subnet
            Dim SqlText As String = String.Format(SqlTemplate, "SUBNETS", FieldName)
            ' No subnet row matched, so ranges are left alone and False is returned.
            If PerformCommand(SqlText) <= 0 Then Exit Function

            'Synch ranges if requested
            If SynchRanges Then
                SqlText = String.Format(SqlTemplate, "IPRANGES", FieldName)
                ' The row count is not checked here, so a subnet with no ranges still returns
                ' True.
                PerformCommand(SqlText)
            End If

            'We succeeded
            Subnets_UpdateScanPort = True

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
        End Try
    End Function

    'Update the scan port flag info for a subnet.
    'Returns true on success.
    '   
    Public Function Subnets_UpdateScanPorts(ByVal SubnetID As Integer, ByVal ScanPrimary As Boolean, ByVal ScanSecondary As Boolean, ByVal ScanRouter As Boolean, ByVal UseRangePorts As Boolean) As Boolean
        Try

            'Initialize
            Subnets_UpdateScanPorts = False

            'Update the record
            Dim sqltext As String _
                    = "UPDATE SUBNETS SET " _
                    & "ScanPrimary=" & DataSupport.MiscSupport.FixBool(ScanPrimary) _
                    & ", ScanSecondary=" & DataSupport.MiscSupport.FixBool(ScanSecondary) _
                    & ", ScanRouter=" & DataSupport.MiscSupport.FixBool(ScanRouter) _
                    & ", UseRangePorts=" & DataSupport.MiscSupport.FixBool(UseRangePorts) _
                    & " WHERE SubnetID=" & SubnetID

            'Perform the action
            If PerformCommand(sqltext) > 0 Then Subnets_UpdateScanPorts = True

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
        End Try
    End Function

#End Region

#Region "Miscellaneous Support Functions (Build)"

    ''' <summary>
    ''' Builds a BOXES query from the condition set. Every clause ends with a space so the next can
    ''' be appended, and AddAnd picks WHERE for the first clause and AND after. CountOnly wins when
    ''' both result flags are set. Returns an empty string on failure.
    ''' </summary>
    Private Function Build_BoxCondition_SQL(ByVal BoxConds As DataSupport.BoxConditions, ByVal CountOnly As Boolean, ByVal MacOnly As Boolean) As String
        Try

            'Initialize, set null string
            Dim DevConds As String = ""
            Dim StateCond As String = ""

            'Start off SQL statement
            Dim sqltext As String = ""
            Dim AddAnd As Boolean = False

            'Return appropriate result type
            If CountOnly Then
                sqltext = "SELECT COUNT(*) FROM BOXES "
            ElseIf MacOnly Then
                sqltext = "SELECT MacNum FROM BOXES "
            Else
                sqltext = "SELECT * FROM BOXES "
            End If

            'Add condition clauses if proper items selected
            If BoxConds.UseUpdateRequired Then
                sqltext &= If(AddAnd, "AND ", "WHERE ")
                sqltext &= DataSupport.MiscSupport.BoolCond("UpdateRequired", BoxConds.UpdateRequired) & " "
                AddAnd = True
            End If
            If BoxConds.UseResetRequired Then
                sqltext &= If(AddAnd, "AND ", "WHERE ")
                sqltext &= DataSupport.MiscSupport.BoolCond("ResetRequired", BoxConds.ResetRequired) & " "
                AddAnd = True
            End If
            If BoxConds.VerifiedOnly Then
                sqltext &= If(AddAnd, "AND ", "WHERE ")
                sqltext &= DataSupport.MiscSupport.BoolCond("WasVerified", True) & " "
                AddAnd = True
            End If
            If BoxConds.SecuredOnly Then
                sqltext &= If(AddAnd, "AND ", "WHERE ")
                ' A NULL SecureStamp also fails this comparison in SQL, so only boxes with a
                ' non-empty stamp are kept.
                sqltext &= "(SecureStamp <> '') "
                AddAnd = True
            End If

            If BoxConds.JustScannedOnly Then
                sqltext &= If(AddAnd, "AND ", "WHERE ")
                sqltext &= DataSupport.MiscSupport.BoolCond("JustScanned", True) & " "
                AddAnd = True
            End If

            'Conditionally exclude sample RPU
            If BoxConds.ExcludeSample Then
                sqltext &= If(AddAnd, "AND ", "WHERE ")
                ' Prefix match: any MAC starting with FF-FF-FF is left out.
                sqltext &= "(MacNum NOT LIKE 'FF-FF-FF%') "
                AddAnd = True
            End If

            'Build extra conditions if supplied
            If BoxConds.DevCondition <> VoipDeviceInfo.DeviceEnums.DevConditionTypes.AnyDevice Then
                DevConds = Me.DevConds_Build(New DevConditionParams(BoxConds.DevCondition))

                'Save appropriate flag if the conditions are non-zero 
                If Len(DevConds) > 0 Then
                    sqltext &= If(AddAnd, "AND ", "WHERE ")
                    sqltext &= DevConds & " "
                    AddAnd = True
                End If
            End If

            'Check for scan state.  When scan state is present we ignore 
            'state settings, but it could be zero or 10 also so we take the
            'unusual step of using the 'Use...' flag to pass the scan condition.

            If BoxConds.UseScanState Then
                ' StateCondition and IncludeIgnored are not consulted on this branch, so ScanState
                ' 10 can be selected here even when IncludeIgnored is false.
                sqltext &= If(AddAnd, "AND ", "WHERE ")
                sqltext &= "(ScanState=" & BoxConds.ScanState & ") "
                AddAnd = True
            Else

                'Build state condition if applicable
                If BoxConds.StateCondition <> VoipDeviceInfo.DeviceEnums.StateConditionTypes.StateForAny Then
                    StateCond = StateConds_Build(BoxConds.StateCondition)
                End If

                'Save appropriate flag if the condition is non-zero 
                If Len(StateCond) > 0 Then
                    sqltext &= If(AddAnd, "AND ", "WHERE ")
                    sqltext &= StateCond & " "
                    AddAnd = True
                ElseIf Not BoxConds.IncludeIgnored Then

                    'Still exclude 'ignored' devices if this is not specified 
                    sqltext &= If(AddAnd, "AND ", "WHERE ")
                    sqltext &= "(ScanState <> 10) "
                    AddAnd = True
                End If

            End If

            'Use selected mac address if supplied 
            If (BoxConds.SelectedMacs IsNot Nothing) AndAlso (BoxConds.SelectedMacs.Count = 1) Then
                Dim MacNum As String = BoxConds.SelectedMacs.Single
                If (Not String.IsNullOrWhiteSpace(MacNum)) Then
                    sqltext &= If(AddAnd, "AND ", "WHERE ")
                    sqltext &= "(MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "') "
                    AddAnd = True
                End If
            End If

            'Add sort clause if not a count only
            If CountOnly Then
                ' The count query gets no ORDER BY, so only the trailing space is trimmed.
                sqltext = Trim(sqltext)
            ElseIf MacOnly Then
                sqltext &= "ORDER BY MacNum"
            Else
                sqltext &= "ORDER BY BoxName, MacNum"
            End If

            'Set the returned value
            Return sqltext

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
            Return ""
        End Try
    End Function

    'Build sql condition used to return records whose field value matches any one of a list of values.
    'by default, it will look for records which are equal to items in the list but the LookForEquals
    'flag can be set to false to look for values not in the list.
    '   
    Private Function Build_FieldMatchCond(ByVal FieldName As String, ByVal MatchValues As List(Of Integer)) As String
        Return Build_FieldMatchCond(FieldName, MatchValues, True)
    End Function

    ''' <summary>
    ''' Field "X" with {3} gives "(X=3)", and with {3,5} gives "(X IN (3,5))". With LookForEquals
    ''' False they give "(X &lt;&gt; 3)" and "(X NOT IN (3,5))".
    ''' </summary>
    Private Function Build_FieldMatchCond(ByVal FieldName As String, ByVal MatchValues As List(Of Integer), ByVal LookForEquals As Boolean) As String

        'Initialize
        Dim sb As New System.Text.StringBuilder(100)

        'Produce an always false condition if no match data 
        If String.IsNullOrWhiteSpace(FieldName) Or MatchValues.Count = 0 Then
            ' The false condition is produced for NOT IN too, so an empty list excludes every row
            ' rather than matching all.
            sb.Append("(1=2)")
            Return sb.ToString
        End If

        'Use single match or IN type statement depending on values
        sb.Append("(")
        sb.Append(FieldName)
        If MatchValues.Count = 1 Then

            'Use simple case
            If LookForEquals Then
                sb.Append("=")
            Else
                sb.Append(" <> ")
            End If
            sb.Append(MatchValues.Item(0))
        Else

            'IN type statement
            If LookForEquals Then
                sb.Append(" IN (")
            Else
                sb.Append(" NOT IN (")
            End If

            'Values
            For ix As Integer = 0 To (MatchValues.Count - 1)
                If ix > 0 Then sb.Append(",")
                sb.Append(MatchValues(ix))
            Next

            'Closure
            sb.Append(")")
        End If

        'Close parenthesis
        sb.Append(")")

        'Return the string
        Return sb.ToString
    End Function

    'Checks whether a single box is missing a specific feature.
    'Returns true if the feature is missing.
    '   
    Private Function Build_List_Single_Only(ByVal MacNum As String, ByVal CondType As VoipDeviceInfo.DeviceEnums.DevConditionTypes) As Boolean
        Try

            Build_List_Single_Only = False
            Dim boxVersion As Version = Nothing
            Dim deviceFeatures As VoipDeviceInfo.FeatureSet = Nothing

            'Check a mac address was supplied
            If Len(MacNum) > 0 Then

                'What is the device type for this box?
                Dim DeviceType As Integer = Boxes_GetDeviceType(MacNum)
                If DeviceType < 0 Then Exit Function

                'Get the code version supported by this box
                If Not Boxes_GetSoftVersion(MacNum, boxVersion) Then Exit Function

                'Check the condition type
                Select Case CondType
                    Case VoipDeviceInfo.DeviceEnums.DevConditionTypes.MissingBoxList
                        If DEVINFO.Item(DeviceType).BoxList.HasFeature(boxVersion) Then Exit Function
                        Build_List_Single_Only = True
                        Exit Function

                    Case VoipDeviceInfo.DeviceEnums.DevConditionTypes.MissingSipLit
                        If DEVINFO.Item(DeviceType).SIPAddressList.HasFeature(boxVersion) Then Exit Function
                        Build_List_Single_Only = True
                        Exit Function

                    Case VoipDeviceInfo.DeviceEnums.DevConditionTypes.MissingEncList
                        ' The encryption list is first checked against the version alone. The
                        ' device's own feature set is read only if that check fails.
                        If DEVINFO.Item(DeviceType).CodeList.HasFeature(boxVersion) Then Exit Function
                        If Not Features_GetDeviceSet(deviceFeatures, MacNum, New List(Of VoipDeviceInfo.DeviceEnums.FeatureTypes) _
                                            From {VoipDeviceInfo.DeviceEnums.FeatureTypes.DisplayEncryptionCodeSet}, False) Then Exit Function
                        If DEVINFO.Item(DeviceType).CodeList.HasFeature(deviceFeatures, boxVersion) Then Exit Function

                        Build_List_Single_Only = True
                        Exit Function

                    Case VoipDeviceInfo.DeviceEnums.DevConditionTypes.MissingLockdownList
                        ' The lockdown and extended supervise lists are checked only together with
                        ' the device feature set.
                        If Not Features_GetDeviceSet(deviceFeatures, MacNum, New List(Of VoipDeviceInfo.DeviceEnums.FeatureTypes) _
                                            From {VoipDeviceInfo.DeviceEnums.FeatureTypes.LockdownCodeSet}, False) Then Exit Function
                        If DEVINFO.Item(DeviceType).LockdownList.HasFeature(deviceFeatures, boxVersion) Then Exit Function

                        Build_List_Single_Only = True
                        Exit Function

                    Case VoipDeviceInfo.DeviceEnums.DevConditionTypes.MissingExtSuperList
                        If Not Features_GetDeviceSet(deviceFeatures, MacNum, New List(Of VoipDeviceInfo.DeviceEnums.FeatureTypes) _
                                            From {VoipDeviceInfo.DeviceEnums.FeatureTypes.ExtendedSuperviseCodeSet}, False) Then Exit Function
                        If DEVINFO.Item(DeviceType).ExtSuperList.HasFeature(deviceFeatures, boxVersion) Then Exit Function

                        Build_List_Single_Only = True
                        Exit Function

                End Select

            End If

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
        End Try
    End Function

    'Builds a secure stamp value
    '   
    Private Function Build_SecureStamp() As String
        Try

            'Initialize
            Return String.Format("{0:MM\/dd\/yyyy HH\:mm\:ss}", Now)

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
            ' An empty string is the failure result.
            Return ""
        End Try
    End Function

#End Region

    'Build list of values suitable for use as sql item list.
    'Returns an empty string if no valid data.
    '   
    Private Function Build_ListForSQL(ByVal lst As List(Of String)) As String
        Try

            'Initialize
            Build_ListForSQL = String.Empty

            'Declare variables
            Dim sItem As String
            Dim AddComma As Boolean

            'Process list
            If (lst Is Nothing) OrElse (lst.Count = 0) Then Exit Function
            Dim sb As Text.StringBuilder = New Text.StringBuilder(lst.Count * 25)
            ' {"A", "B"} gives "('A','B')", with each item passed through FixString.
            sb.Append("(")
            For Each sItem In lst
                If AddComma Then sb.Append(",")
                sb.Append("'")
                sb.Append(DataSupport.MiscSupport.FixString(sItem))
                sb.Append("'")
                AddComma = True
            Next
            sb.Append(")")
            Build_ListForSQL = sb.ToString

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Lists the table and field pairs that hold addresses. Each style in ExcludeItems drops its
    ''' group. Returns Nothing only on an exception.
    ''' </summary>
    Private Function GetAllAddressFields(ByVal ExcludeItems As List(Of VoipDeviceInfo.DeviceEnums.AddrPortStyles)) As List(Of DataSupport.TableFieldItem)
        Try

            Dim rcoll As New List(Of DataSupport.TableFieldItem)

            ' Nothing is treated as an empty list, so every group is returned.
            If (ExcludeItems Is Nothing) Then ExcludeItems = New List(Of VoipDeviceInfo.DeviceEnums.AddrPortStyles)

            'Add multicast address items
            If Not ExcludeItems.Contains(VoipDeviceInfo.DeviceEnums.AddrPortStyles.GroupMulticast) Then
                rcoll.Add(New DataSupport.TableFieldItem("NETWORK", "v1mcast"))
                rcoll.Add(New DataSupport.TableFieldItem("NETWORK", "v2ctlmcast"))
                rcoll.Add(New DataSupport.TableFieldItem("NETWORK", "v2audiomcast"))
                rcoll.Add(New DataSupport.TableFieldItem("NETWORK", "setupmcast"))
                rcoll.Add(New DataSupport.TableFieldItem("NETWORK", "debugmcast"))
            End If

            'Add single address items
            If Not ExcludeItems.Contains(VoipDeviceInfo.DeviceEnums.AddrPortStyles.Address) Then
                rcoll.Add(New DataSupport.TableFieldItem("SCOPEITEMS", "Address1"))
                rcoll.Add(New DataSupport.TableFieldItem("SCOPEITEMS", "Address2"))
            End If

            'Add group items
            If Not ExcludeItems.Contains(VoipDeviceInfo.DeviceEnums.AddrPortStyles.Group) Then
                rcoll.Add(New DataSupport.TableFieldItem("GROUPS", "MulticastAddr"))
            End If

            'Polycom items
            If Not ExcludeItems.Contains(VoipDeviceInfo.DeviceEnums.AddrPortStyles.Polycom) Then
                rcoll.Add(New DataSupport.TableFieldItem("POLYCOM", "PolyMCast"))
            End If

            'RCA control multicast address
            If Not ExcludeItems.Contains(VoipDeviceInfo.DeviceEnums.AddrPortStyles.RcaControl) Then
                rcoll.Add(New DataSupport.TableFieldItem("RCAPROPS", "RcaCtlMcast"))
            End If

            'RCA various other fields
            If Not ExcludeItems.Contains(VoipDeviceInfo.DeviceEnums.AddrPortStyles.RcaInfo) Then
                rcoll.Add(New DataSupport.TableFieldItem("RCAPROPS", "OWMcast"))
            End If

            'Return the collection
            Return rcoll

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The Snmp and TcpSettings styles only affect this list, as there are no address fields for
    ''' them.
    ''' </summary>
    Private Function GetAllPortFields(ByVal ExcludeItems As List(Of VoipDeviceInfo.DeviceEnums.AddrPortStyles)) As List(Of DataSupport.TableFieldItem)
        Try

            Dim rcoll As New List(Of DataSupport.TableFieldItem)

            If (ExcludeItems Is Nothing) Then ExcludeItems = New List(Of VoipDeviceInfo.DeviceEnums.AddrPortStyles)

            'Add multicast address items
            If Not ExcludeItems.Contains(VoipDeviceInfo.DeviceEnums.AddrPortStyles.GroupMulticast) Then
                rcoll.Add(New DataSupport.TableFieldItem("NETWORK", "v1ctlport"))
                rcoll.Add(New DataSupport.TableFieldItem("NETWORK", "v2ctlport"))
                rcoll.Add(New DataSupport.TableFieldItem("NETWORK", "v2audioport"))
                rcoll.Add(New DataSupport.TableFieldItem("NETWORK", "setupport"))
                rcoll.Add(New DataSupport.TableFieldItem("NETWORK", "secsetupport"))
                rcoll.Add(New DataSupport.TableFieldItem("NETWORK", "RouterPort"))
                rcoll.Add(New DataSupport.TableFieldItem("NETWORK", "debugport"))
                rcoll.Add(New DataSupport.TableFieldItem("NETWORK", "debugsecport"))
            End If

            'Add single address items
            If Not ExcludeItems.Contains(VoipDeviceInfo.DeviceEnums.AddrPortStyles.Address) Then
                rcoll.Add(New DataSupport.TableFieldItem("SCOPEITEMS", "Port1"))
                rcoll.Add(New DataSupport.TableFieldItem("SCOPEITEMS", "Port2"))
            End If

            'Add group items
            If Not ExcludeItems.Contains(VoipDeviceInfo.DeviceEnums.AddrPortStyles.Group) Then
                rcoll.Add(New DataSupport.TableFieldItem("GROUPS", "MulticastPort"))
            End If

            'Polycom items
            If Not ExcludeItems.Contains(VoipDeviceInfo.DeviceEnums.AddrPortStyles.Polycom) Then
                rcoll.Add(New DataSupport.TableFieldItem("POLYCOM", "PolyPort"))
            End If

            'Snmp items
            If Not ExcludeItems.Contains(VoipDeviceInfo.DeviceEnums.AddrPortStyles.Snmp) Then
                rcoll.Add(New DataSupport.TableFieldItem("SNMP", "SnmpPort"))
            End If

            'Serial items
            If Not ExcludeItems.Contains(VoipDeviceInfo.DeviceEnums.AddrPortStyles.TcpSettings) Then
                rcoll.Add(New DataSupport.TableFieldItem("SERIALPROPS", "TcpCtrlPort"))
                rcoll.Add(New DataSupport.TableFieldItem("SERIALPROPS", "TcpDataPort"))
            End If

            'RCA base control address
            If Not ExcludeItems.Contains(VoipDeviceInfo.DeviceEnums.AddrPortStyles.RcaControl) Then
                rcoll.Add(New DataSupport.TableFieldItem("RCAPROPS", "RcaCtlPort"))
            End If

            'RCA various other fields
            If Not ExcludeItems.Contains(VoipDeviceInfo.DeviceEnums.AddrPortStyles.RcaInfo) Then
                rcoll.Add(New DataSupport.TableFieldItem("RCAPROPS", "RcaScanPort"))
                rcoll.Add(New DataSupport.TableFieldItem("RCAPROPS", "OWPort"))
                rcoll.Add(New DataSupport.TableFieldItem("RCAPROPS", "HFPort"))
            End If

            'Return the collection
            Return rcoll

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
            Return Nothing
        End Try

    End Function

End Class
