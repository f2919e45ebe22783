' Reads box records from the BOXES table, alone or joined with NETWORK and BOXLIST, and hands them
' to callers as dictionaries, lists, hash sets or single values keyed by MacNum. Each method
' builds a SQL string and runs it through FillDataTable or ExecuteStrQuery. It then converts the
' rows in memory, sometimes applying per-row filters that the SQL does not express. Every
' collection result goes out through a ByRef parameter that is first replaced with a new empty
' collection, and the Boolean return reports success. Several methods clear the collection again
' on failure, so a caller does not act on partial data. Exceptions are written to Trace and turned
' into a failure return instead of being thrown.
Imports System.Data.SQLite
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo

Partial Public Class BaseAccess
    Inherits AccessHost


    ''' <summary>
    ''' Returns every box matched by BoxConds, keyed by MacNum, with each record filled by
    ''' Boxes_GetRowValues. The SQL comes from Build_BoxCondition_SQL, and an empty string fails the
    ''' call without querying. BoxConds.SelectedMacs is applied in memory rather than in SQL: a null
    ''' or empty set keeps all rows, and otherwise only rows whose MacNum is in the set are kept.
    ''' For example, a query returning A, B and C with SelectedMacs {B} yields one record.
    ''' </summary>
    Public Function Boxes_GetAll(ByRef BoxRecs As Dictionary(Of String, dbBox), BoxConds As BoxConditions) As Boolean

        Dim Result As Boolean
        Dim SQL As String
        Dim SelMacs As HashSet(Of String) = Nothing

        Try
            Result = True
            BoxRecs = New Dictionary(Of String, dbBox)

            SQL = Build_BoxCondition_SQL(BoxConds, False, False)

            If Len(SQL) = 0 Then
                Result = False

            Else
                Using BoxTable As DataTable = FillDataTable("BOXES", SQL)
                    SelMacs = BoxConds.SelectedMacs

                    For Each R As DataRow In BoxTable.Rows
                        Dim UseEm As Boolean
                        Dim MacNum As String
                        Dim ItemRec As dbBox

                        UseEm = True
                        MacNum = CStr(R("MacNum"))

                        If (SelMacs IsNot Nothing) AndAlso (SelMacs.Count > 0) Then
                            If Not SelMacs.Contains(MacNum) Then
                                UseEm = False
                            End If
                        End If

                        If UseEm Then
                            ItemRec = New dbBox
                            If Boxes_GetRowValues(R, ItemRec) Then
                                ' Add throws if the query returns the same MacNum twice. The Catch
                                ' then reports failure and the Finally block clears the
                                ' dictionary.
                                BoxRecs.Add(MacNum, ItemRec)
                            Else
                                ' A row that fails to convert marks the call failed, but the loop
                                ' goes on. The Finally block then empties BoxRecs, so one bad row
                                ' returns False with no records at all.
                                Result = False
                            End If
                        End If
                    Next
                End Using
            End If

            Return Result

        Catch ex As Exception
            Result = False

            Trace.WriteLine(ex.ToString)
            ' Nothing converts to False for a Boolean return, so this matches Result.
            Return Nothing

        Finally
            ' Runs on both the success and the failure path, and only a failed call loses its
            ' records.
            If (Not Result) AndAlso (BoxRecs IsNot Nothing) Then
                BoxRecs.Clear()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Maps every box's MacNum to its BoxName, with no conditions or filtering. Any exception
    ''' returns False, including a duplicate MacNum on Add or a null column that CStr cannot
    ''' convert. The rows added before the exception stay in BoxNames, since no Finally block clears
    ''' them.
    ''' </summary>
    Public Function Boxes_GetAllNames(ByRef BoxNames As Dictionary(Of String, String)) As Boolean

        Dim SQL As String
        Dim MacNum As String
        Dim BoxName As String

        Try
            BoxNames = New Dictionary(Of String, String)

            SQL = "SELECT MacNum, BoxName FROM BOXES"

            Using BoxTable As DataTable = FillDataTable("BOXES", SQL)
                For Each R As DataRow In BoxTable.Rows
                    MacNum = CStr(R("MacNum"))
                    BoxName = CStr(R("BoxName"))
                    BoxNames.Add(MacNum, BoxName)
                Next
            End Using

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Selects the boxes that a given verify operation can act on and returns basic records keyed
    ''' by MacNum. Filtering happens in two stages. First the SQL narrows by verification flags, a
    ''' scan-state condition, an optional device condition and, for a single selected item, its
    ''' MacNum. Then each row is checked against the DEVINFO capabilities for its DevType, the
    ''' bad-password option and the caller's selection. A query with no rows returns True with an
    ''' empty dictionary, and a single-select verify with no selected items returns False with an
    ''' empty dictionary.
    ''' </summary>
    Public Function Boxes_GetForVerification(VerifyType As VerifyTypes, ItemMacs As HashSet(Of String),
                                             IncludeVerified As Boolean, HideBadPasswd As Boolean,
                                             ByRef BoxRecs As Dictionary(Of String, dbBoxBasic)) As Boolean

        Dim Result As Boolean
        Dim AddThis As Boolean
        Dim MacNum As String
        Dim DevType As Integer
        Dim ScanState As Integer
        Dim WasReplaced As Boolean
        Dim WasVerified As Boolean
        Dim ItemRec As dbBoxBasic

        Try
            'Collection ItemMacs holds the Macs of the items already selected in the UI. For verifies
            'that allow single select, only the items in ItemMacs are returned, and nothing is returned
            'when ItemMacs is empty.

            Result = False
            Dim ReadTable As Boolean = True                             'Val is false when no items can be returned
            Dim CheckItemMacs As Boolean = False                        'Val is true when rows must be in ItemMacs
            BoxRecs = New Dictionary(Of String, dbBoxBasic)
            ' Every later clause is appended with a leading AND and a trailing space, so this base
            ' WHERE must stay in place for the string to remain valid SQL.
            Dim SQL As String = "SELECT * FROM BOXES WHERE (MacNum NOT LIKE 'FF-FF-FF%') "

            ' AllAddresses, FirmwareAndBoot and ProgFirmware get no WasVerified filter here. The
            ' firmware types apply IncludeVerified per row instead, and AllAddresses always
            ' includes verified boxes.
            If (VerifyType <> VerifyTypes.AllAddresses) And
               (VerifyType <> VerifyTypes.FirmwareAndBoot) And
               (VerifyType <> VerifyTypes.ProgFirmware) Then

                If Not IncludeVerified Then
                    If VerifyType = VerifyTypes.VerifyResets Then
                        'The applicable resets are ones that failed verification or were recovered (recovery resets all possible
                        'verify targets).
                        SQL &= "AND (" & BoolCond("WasVerified", False) & " OR " & BoolCond("WasRecovered", True) & ") "

                    Else
                        'All other verifies can skip boxes that have succeeded
                        SQL &= "AND " & BoolCond("WasVerified", False) & " "

                    End If
                End If
            End If

            'Any verify that supports a ScanState Condition is handled here
            Dim StateCondition As String
            ' Only the two firmware types and the two upload types choose a different condition
            ' builder. Every other branch, including Case Else, uses StateForVerifiy, so a new
            ' verify type gets that condition unless a case is added for it.
            Select Case VerifyType
                Case VerifyTypes.VerifyRecovery
                    StateCondition = StateConds_Build(StateConditionTypes.StateForVerifiy)

                Case VerifyTypes.ProgFirmware, VerifyTypes.FirmwareAndBoot
                    StateCondition = StateConds_Build(StateConditionTypes.StateForFirmware)

                Case VerifyTypes.VerifyIOCards, VerifyTypes.VerifyStreamPorts, VerifyTypes.VerifyADMs
                    StateCondition = StateConds_Build(StateConditionTypes.StateForVerifiy)

                Case VerifyTypes.VerifyDinRly, VerifyTypes.VerifyTempChecks, VerifyTypes.StartStopTransmitters
                    StateCondition = StateConds_Build(StateConditionTypes.StateForVerifiy)

                Case VerifyTypes.VerifyClock, VerifyTypes.VerifySerial
                    StateCondition = StateConds_Build(StateConditionTypes.StateForVerifiy)

                Case VerifyTypes.VerifyRealTime, VerifyTypes.ShowRealTime
                    StateCondition = StateConds_Build(StateConditionTypes.StateForVerifiy)

                Case VerifyTypes.UploadFiles, VerifyTypes.VerifyUpgradeKey
                    StateCondition = StateConds_Build(StateConditionTypes.StateForUploadFiles)

                Case VerifyTypes.VerifySwitches
                    StateCondition = StateConds_Build(StateConditionTypes.StateForVerifiy)

                Case VerifyTypes.FactoryDefaults
                    StateCondition = StateConds_Build(StateConditionTypes.StateForVerifiy)

                Case VerifyTypes.VerifyPrograms
                    StateCondition = StateConds_Build(StateConditionTypes.StateForVerifiy)

                Case VerifyTypes.CheckVoipCalls, VerifyTypes.VerifySipClientStartStop, VerifyTypes.VerifySipTransport
                    StateCondition = StateConds_Build(StateConditionTypes.StateForVerifiy)

                Case VerifyTypes.ShutdownDevice
                    StateCondition = StateConds_Build(StateConditionTypes.StateForVerifiy)

                Case VerifyTypes.ShutdownTimes
                    StateCondition = StateConds_Build(StateConditionTypes.StateForVerifiy)

                Case VerifyTypes.VerifyScheduled
                    StateCondition = StateConds_Build(StateConditionTypes.StateForVerifiy)

                Case Else
                    StateCondition = StateConds_Build(StateConditionTypes.StateForVerifiy)

            End Select

            ' An empty or blank condition from StateConds_Build adds no clause, which leaves scan
            ' state unfiltered in the SQL.
            If Not String.IsNullOrWhiteSpace(StateCondition) Then
                SQL &= "AND " & StateCondition & " "
            End If

            'Any verify that supports a device condition is handled here
            Dim DevCondition As String
            ' Only the two SIP verify types are restricted by a device condition, which limits
            ' them to devices matching the SIPActive condition.
            Select Case VerifyType
                Case VerifyTypes.VerifySipClientStartStop, VerifyTypes.VerifySipTransport
                    DevCondition = DevConds_Build(New DevConditionParams(DevConditionTypes.SIPActive))

                Case Else
                    DevCondition = String.Empty
            End Select
            If Not String.IsNullOrWhiteSpace(DevCondition) Then
                SQL &= "AND " & DevCondition & " "
            End If

            'If the verify allows single select, then only the items selected by the caller are used.
            If DeviceInfo.VerifyAllowsSingleSelect(VerifyType) Then
                CheckItemMacs = True

                ' With no selected items the table is never read, Result stays False, and the
                ' Finally block empties BoxRecs.
                If ItemMacs Is Nothing Then
                    ReadTable = False
                ElseIf ItemMacs.Count = 0 Then
                    ReadTable = False
                ElseIf ItemMacs.Count = 1 Then
                    ' A single selection is narrowed in SQL. With two or more items, the MacNum
                    ' test is left to the row loop through CheckItemMacs. For example, {A} adds
                    ' MacNum='A' here, while {A, B} adds nothing here and the loop later drops
                    ' every row other than A and B.
                    SQL &= "AND (MacNum='" & FixString(ItemMacs.Single) & "') "
                End If
            End If

            ' ORDER BY must be the last clause, so every filter above has to be appended before
            ' it.
            SQL &= "ORDER BY BoxName, MacNum"

            If ReadTable Then
                Using BoxTable As DataTable = FillDataTable("BOXES", SQL, True)
                    ' No matching rows counts as success with an empty dictionary, not as a
                    ' failure.
                    If BoxTable.Rows.Count = 0 Then
                        Result = True

                    Else
                        For Each R As DataRow In BoxTable.Rows
                            AddThis = False
                            MacNum = CStr(R("MacNum"))
                            ' DevType indexes DEVINFO below, and the flags found there decide
                            ' inclusion for most verify types.
                            DevType = CInt(R("DevType"))
                            ScanState = CInt(R("ScanState"))
                            WasReplaced = CBool(R("WasReplaced"))
                            WasVerified = CBool(R("WasVerified"))

                            Select Case VerifyType
                                Case VerifyTypes.VerifyClock, VerifyTypes.VerifySerial
                                    ' Clock and serial verifies skip device types whose
                                    ' FixedNetwork flag is set.
                                    If Not DEVINFO(DevType).FixedNetwork Then AddThis = True

                                Case VerifyTypes.VerifyStreamPorts
                                    ' Stream ports are included when either the UpdateRequired or
                                    ' the ResetRequired column is set. The Or is applied to the
                                    ' raw column values before CBool converts the result.
                                    If CBool(R("UpdateRequired") Or R("ResetRequired")) Then AddThis = True

                                Case VerifyTypes.VerifyTempChecks
                                    ' VerifyTempChecks takes only boxes flagged ResetRequired,
                                    ' whatever their other state.
                                    AddThis = CBool(R("ResetRequired"))

                                Case VerifyTypes.ProgFirmware, VerifyTypes.FirmwareAndBoot
                                    ' This is where IncludeVerified takes effect for firmware,
                                    ' since the SQL skipped the WasVerified filter. A replaced box
                                    ' qualifies only when it is not StateLoaded.
                                    If DEVINFO(DevType).AllowProgramFirmware AndAlso
                                       (Not WasReplaced Or Not (ScanState = ScanStates.StateLoaded)) AndAlso
                                       (Not WasVerified Or IncludeVerified) Then
                                        ' For example, a box with WasVerified True and WasReplaced
                                        ' False is added only when IncludeVerified is True, and
                                        ' only if its DevType allows program firmware.
                                        AddThis = True
                                    End If

                                Case VerifyTypes.VerifyScheduled
                                    If DEVINFO(DevType).ChannelPaging.FeaturePossible Then AddThis = True

                                Case VerifyTypes.VerifyRealTime, VerifyTypes.ShowRealTime
                                    If DEVINFO(DevType).RealTimeVolume.FeaturePossible Then AddThis = True

                                Case VerifyTypes.UploadFiles, VerifyTypes.VerifyUpgradeKey
                                    If DEVINFO(DevType).UploadFilesPossible Then AddThis = True

                                Case VerifyTypes.VerifySwitches
                                    If DEVINFO(DevType).HasSerialCards Then AddThis = True

                                Case VerifyTypes.FactoryDefaults
                                    ' The SQL state condition alone is not enough. StateLoaded boxes
                                    ' are excluded here as well.
                                    If DEVINFO(DevType).AllowClearDNS AndAlso
                                       (ScanState <> ScanStates.StateLoaded) Then AddThis = True

                                Case VerifyTypes.ShutdownDevice
                                    If DEVINFO(DevType).AllowShutdown Then AddThis = True

                                Case VerifyTypes.ShutdownTimes
                                    If DEVINFO(DevType).TimeZoneAdjust Then AddThis = True

                                Case VerifyTypes.CheckVoipCalls, VerifyTypes.VerifySipClientStartStop, VerifyTypes.VerifySipTransport
                                    ' These verifies take any box that has not been replaced. The
                                    ' device type is not checked here; for the two SIP types, the
                                    ' SIPActive condition in the SQL has already limited the rows.
                                    If Not WasReplaced Then AddThis = True

                                Case Else
                                    'Unless handled above, all others are selected
                                    AddThis = True

                            End Select

                            ' This runs after the type checks, so HideBadPasswd drops StateBadPasswd
                            ' boxes for every verify type.
                            If AddThis AndAlso (HideBadPasswd And (ScanState = ScanStates.StateBadPasswd)) Then AddThis = False

                            ' CheckItemMacs is True only for single-select verifies, and the table
                            ' is read in that case only when ItemMacs holds at least one item, so
                            ' Contains is never called on Nothing.
                            If AddThis Then
                                'Verifies that allow single select only use the items selected by the caller
                                If CheckItemMacs AndAlso Not ItemMacs.Contains(MacNum) Then AddThis = False
                            End If

                            If AddThis Then
                                ItemRec = New dbBoxBasic
                                ItemRec.MacNum = MacNum
                                ItemRec.DevType = DevType
                                ItemRec.WasReplaced = WasReplaced
                                ItemRec.IPAddr = CStr(R("IPAddress"))
                                ItemRec.BoxName = CStr(R("BoxName"))

                                ' Add throws on a repeated MacNum. That sends control to the Catch
                                ' while Result is still False, so the call fails.
                                BoxRecs.Add(MacNum, ItemRec)
                            End If
                        Next

                        ' Result becomes True only after every row has been processed. An
                        ' exception mid-loop therefore leaves it False, and the Finally block
                        ' clears the partial records.
                        Result = True
                    End If
                End Using
            End If

            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result

        Finally
            ' Runs on every path, so any False return, whether from an empty single selection or
            ' from an exception, hands back an empty dictionary.
            If Not Result Then BoxRecs.Clear()

        End Try

    End Function

    '============================================================================================================
    '   LOADED ITEM TABLE SUPPORT - Below functions are only used to access info on the items loaded on the form.
    '============================================================================================================

    Public Function Boxes_GetLargeChannelMacs(MacNum As String, ChannelSize As Integer, ByRef LargeMacs As HashSet(Of String)) As Boolean

        ' Collects the MacNums whose channel count exceeds ChannelSize. It takes them from BOXES
        ' for any box, and from BOXLIST for rows tied to the given MacNum or to the fixed MacNum
        ' literal in the query. UNION merges the two selects and drops duplicates, and the HashSet
        ' would absorb any repeat as well. For example, with ChannelSize 8 a row with 16 channels
        ' is returned, while one with exactly 8 is not.
        Dim SQL As String
        Dim ItemMac As String

        ' Both selects alias their column to this name, so the UNION result and the row read below
        ' share one column name.
        Const ItemMacF As String = "ItemMac"

        Try
            LargeMacs = New HashSet(Of String)

            'Get all loaded devices whose channel count is larger than ChannelSize. Since the loaded channel count can be overridden by values in
            'the BoxList table, we need to pull all relevant items from both the BOXES and BOXLIST tables.

            SQL = "SELECT DISTINCT A.MacNum AS " & ItemMacF & " FROM BOXES AS A WHERE (A.Channels > " & ChannelSize & ") " &
                  "UNION SELECT DISTINCT B." & ItemMacF & " AS " & ItemMacF & " FROM BOXLIST AS B WHERE (B.Channels > " & ChannelSize & ") " &
                   "AND ((B.MacNum='00-00-00-00-00-00') OR (B.MacNum='" & FixString(MacNum) & "'))"

            Using LoadedBoxTable As DataTable = FillDataTable("BOXES", SQL)
                For Each R As DataRow In LoadedBoxTable.Rows
                    ItemMac = CStr(R(ItemMacF))
                    LargeMacs.Add(ItemMac)
                Next
            End Using

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' On failure LargeMacs keeps any items added before the exception, and only the return
            ' value signals the failure.
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Maps MacNum to Channels for boxes whose ScanState is StateLoaded; the enum is concatenated
    ''' into the WHERE clause as its numeric value. Result turns True only after the loop, so a
    ''' conversion error or a duplicate MacNum returns False. Entries already added are not cleared.
    ''' </summary>
    Public Function Boxes_GetLoadedChannelCounts(ByRef ChannelCounts As Dictionary(Of String, Integer)) As Boolean

        Dim Result As Boolean
        Dim SQL As String
        Dim MacNum As String
        Dim Channels As Integer

        Try
            Result = False
            ChannelCounts = New Dictionary(Of String, Integer)

            'Returns data for all loaded boxes
            SQL = "SELECT MacNum, Channels FROM BOXES WHERE (ScanState=" & ScanStates.StateLoaded & ") ORDER BY MacNum"

            Using BoxTable As DataTable = FillDataTable("BOXES", SQL)
                For Each R As DataRow In BoxTable.Rows
                    MacNum = CStr(R("MacNum"))
                    Channels = CInt(R("Channels"))
                    ChannelCounts.Add(MacNum, Channels)
                Next

                Result = True
            End Using

            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function


    ''' <summary>
    ''' Builds a lookup from IP address to box name for loaded boxes. It uses the scanned IPAddress
    ''' when the NETWORK row has EditDHCP set and the edited EditIP otherwise. The INNER JOIN drops
    ''' loaded boxes that have no NETWORK row, and addresses rejected by
    ''' DeviceSupport.IsDefinedAddress are left out.
    ''' </summary>
    Public Function Boxes_GetLoadedIPNames(ByRef IPNames As Dictionary(Of String, String)) As Boolean

        Dim Result As Boolean
        Dim SQL As String
        Dim MacNum As String
        Dim IPAddress As String
        Dim BoxName As String

        Try
            Result = True
            IPNames = New Dictionary(Of String, String)

            SQL = "SELECT B.MacNum, B.IPAddress, B.BoxName, B.DevType, N.EditDHCP, N.EditIP " &
                  "FROM BOXES AS B INNER JOIN NETWORK AS N ON B.MacNum=N.MacNum " &
                  "WHERE (B.ScanState=" & ScanStates.StateLoaded & ") " &
                  "ORDER BY B.BoxName, B.MacNum"

            Using BoxTable As DataTable = FillDataTable("BOXES", SQL)
                For Each R As DataRow In BoxTable.Rows
                    MacNum = CStr(R("MacNum"))
                    BoxName = CStr(R("BoxName"))

                    If CBool(R("EditDHCP")) Then
                        IPAddress = CStr(R("IPAddress"))
                    Else
                        IPAddress = CStr(R("EditIP"))
                    End If

                    ' A blank name is replaced by the MacNum, so blank names are not confused with
                    ' the duplicate marker below.
                    If String.IsNullOrWhiteSpace(BoxName) Then BoxName = MacNum
                    If DeviceSupport.IsDefinedAddress(IPAddress) Then
                        If IPNames.ContainsKey(IPAddress) Then
                            ' For example, two loaded boxes at one address leave that key mapped
                            ' to an empty string, and a third box at the same address leaves it
                            ' empty. Callers can therefore detect conflicts by an empty name.
                            IPNames.Item(IPAddress) = ""                    'Flag duplicate IP's
                        Else
                            IPNames.Add(IPAddress, BoxName)
                        End If
                    End If
                Next
            End Using

        Catch ex As Exception
            Result = False

            Trace.WriteLine(ex.ToString)

        Finally
            ' A failed call returns an empty dictionary. The Return sits after the Try block, so
            ' it reflects Result as the Catch left it.
            If Not Result AndAlso (IPNames IsNot Nothing) Then
                IPNames.Clear()
            End If
        End Try

        Return Result
    End Function


    ''' <summary>
    ''' Returns basic records for loaded boxes that have a usable address, ordered by BoxName and
    ''' then MacNum. StaticOnly keeps only boxes whose NETWORK row has EditDHCP off and an EditIP
    ''' other than 0.0.0.0. CondType AnyDevice adds no device clause; any other type is built
    ''' against the B alias and must yield a non-empty condition.
    ''' </summary>
    Public Function Boxes_GetLoadedIPRecs(StaticOnly As Boolean, CondType As DevConditionTypes, ByRef BoxRecs As List(Of dbBoxBasic)) As Boolean

        Dim Result As Boolean
        Dim SQL As String
        Dim IPAddress As String
        Dim ItemRec As dbBoxBasic
        Dim DevCond As String = String.Empty

        Try
            Result = True
            BoxRecs = New List(Of dbBoxBasic)

            ' For any condition other than AnyDevice, an empty built condition fails the call
            ' without querying. The "B" alias ties the condition to the BOXES alias used below.
            If CondType <> DevConditionTypes.AnyDevice Then
                DevCond = DevConds_Build(New DevConditionParams("B", CondType))
                If DevCond.Length = 0 Then Result = False
            End If

            If Result Then
                SQL = "SELECT B.MacNum, B.IPAddress, B.BoxName, B.DevType, " &
                             "B.WasReplaced, N.EditDHCP, N.EditIP " &
                         "FROM BOXES AS B INNER JOIN NETWORK AS N ON B.MacNum=N.MacNum " &
                         "WHERE (B.ScanState=" & ScanStates.StateLoaded & ") "

                If StaticOnly Then
                    SQL &= "AND " & BoolCond("N.EditDHCP", False) & " AND (N.EditIP <> '0.0.0.0') "
                End If

                If (DevCond.Length > 0) Then
                    SQL &= "AND " & DevCond & " "
                End If

                SQL &= "ORDER BY B.BoxName, B.MacNum"

                Using BoxTable As DataTable = FillDataTable("BOXES", SQL)
                    For Each R As DataRow In BoxTable.Rows
                        ' The address is chosen as in Boxes_GetLoadedIPNames. With StaticOnly, the
                        ' SQL guarantees that the EditIP branch is taken.
                        If CBool(R("EditDHCP")) Then
                            IPAddress = CStr(R("IPAddress"))
                        Else
                            IPAddress = CStr(R("EditIP"))
                        End If

                        ' Rows whose chosen address is not defined are skipped without failing the
                        ' call, so the list can be shorter than the query result.
                        If DeviceSupport.IsDefinedAddress(IPAddress) Then
                            ItemRec = New dbBoxBasic
                            ItemRec.MacNum = CStr(R("MacNum"))
                            ItemRec.IPAddr = IPAddress
                            ItemRec.BoxName = CStr(R("BoxName"))
                            ItemRec.DevType = CInt(R("DevType"))
                            ItemRec.WasReplaced = CBool(R("WasReplaced"))

                            BoxRecs.Add(ItemRec)
                        End If
                    Next
                End Using
            End If

        Catch ex As Exception
            Result = False

            Trace.WriteLine(ex.ToString)

        Finally
            ' A failed call, including one stopped by an empty device condition, returns an empty
            ' list.
            If Not Result AndAlso BoxRecs IsNot Nothing Then
                BoxRecs.Clear()
            End If
        End Try

        Return Result
    End Function

    '============================================================================================================

    Public Function Boxes_GetMacs(ByRef BoxMacs As List(Of String), BoxConds As BoxConditions) As Boolean

        ' Lists the MacNum of each box matched by BoxConds; Build_BoxCondition_SQL is called here
        ' with True as its last argument, unlike Boxes_GetAll. An empty SQL string returns False,
        ' while a query with no rows returns True and an empty list. Both the empty-SQL case and
        ' an exception leave BoxMacs empty through the Finally block.
        Dim Result As Boolean
        Dim SQL As String
        Dim MacNum As String

        Try
            Result = False
            BoxMacs = New List(Of String)

            SQL = Build_BoxCondition_SQL(BoxConds, False, True)

            If Len(SQL) > 0 Then
                Using BoxTable As DataTable = FillDataTable("BOXES", SQL)
                    If BoxTable.Rows.Count > 0 Then
                        For Each R As DataRow In BoxTable.Rows
                            MacNum = CStr(R("MacNum"))
                            BoxMacs.Add(MacNum)
                        Next
                    End If

                    Result = True
                End Using
            End If

            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result

        Finally
            If Not Result Then BoxMacs.Clear()

        End Try

    End Function


    '02-05-2017  Same as above but returns a hash set rather than list.
    Public Function Boxes_GetMacs(ByRef BoxMacs As HashSet(Of String), BoxConds As BoxConditions) As Boolean

        ' Follows the same flow as the List overload, except that a repeated MacNum is absorbed by
        ' the HashSet instead of appearing twice.
        Dim Result As Boolean
        Dim SQL As String
        Dim MacNum As String

        Try
            Result = False
            BoxMacs = New HashSet(Of String)

            SQL = Build_BoxCondition_SQL(BoxConds, False, True)

            If Len(SQL) > 0 Then
                Using BoxTable As DataTable = FillDataTable("BOXES", SQL)
                    If BoxTable.Rows.Count > 0 Then
                        For Each R As DataRow In BoxTable.Rows
                            MacNum = CStr(R("MacNum"))
                            BoxMacs.Add(MacNum)
                        Next
                    End If

                    Result = True
                End Using
            End If

            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result

        Finally
            If Not Result Then BoxMacs.Clear()

        End Try

    End Function


    ''' <summary>
    ''' Returns the BoxName of the given box through ExecuteStrQuery. The MacNum passes through
    ''' FixString before it is placed inside the quoted literal, and an exception yields an empty
    ''' string.
    ''' </summary>
    Public Function Boxes_GetName(MacNum As String) As String

        Dim SQL As String

        Try
            SQL = "SELECT BoxName FROM BOXES WHERE (MacNum='" & FixString(MacNum) & "')"
            Return ExecuteStrQuery(SQL)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ""
        End Try

    End Function


    ''' <summary>
    ''' Uses the same pattern as Boxes_GetName for the IPAddress column; an exception returns an
    ''' empty string instead of being thrown.
    ''' </summary>
    Public Function Boxes_GetIPAddress(MacNum As String) As String
        Dim SQL As String

        Try
            SQL = "SELECT IPAddress FROM BOXES WHERE (MacNum='" & FixString(MacNum) & "')"
            Return ExecuteStrQuery(SQL)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' Reads the three software version columns for one box and passes the first row to
    ''' Boxes_BuildSoftVers to build a Version. When no row exists, or when an exception occurs,
    ''' including one inside Boxes_BuildSoftVers, the Finally block sets VersObj to
    ''' VersFuncs.DefaultVersion(). VersObj is therefore assigned on every path, alongside a False
    ''' return on failure.
    ''' </summary>
    Public Function Boxes_GetSoftVersion(MacNum As String, ByRef VersObj As Version) As Boolean

        Dim Result As Boolean
        Dim SQL As String

        Try
            Result = False

            SQL = "SELECT SoftwareMajor, SoftwareMinor, SoftwareBuild FROM BOXES " &
                  "WHERE MacNum='" & FixString(MacNum) & "'"

            Using Table As DataTable = FillDataTable("BOXES", SQL)
                If Table.Rows.Count > 0 Then
                    Dim R As DataRow = Table.Rows(0)
                    VersObj = Boxes_BuildSoftVers(R)
                    Result = True
                End If
            End Using

            Return Result

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result

        Finally
            If Not Result Then VersObj = VersFuncs.DefaultVersion()

        End Try
    End Function

End Class
