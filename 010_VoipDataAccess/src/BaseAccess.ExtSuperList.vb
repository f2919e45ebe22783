' Keeps the EXTSUPERLIST table in step with the INPUTS and BOXES tables, and reads and writes the
' per-box FAILOVER table. ExtSuperList_Synchronize first asks ExtSuperList_SynchMissingItems to
' delete list rows whose input is no longer an active ExtSupervision input. It then asks
' ExtSuperList_SynchFoundItems to add or refresh rows for active inputs. Both helpers share one
' running list of box MACs that need an update, and the caller flags those boxes with
' Boxes_SetUpdateRequired. List rows whose MacNum is "00-00-00-00-00-00" stand for every available
' box, so touching one marks all of those boxes for update.
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo.DeviceEnums
Imports Nortavio.Common

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "ExtSuperList Table... "

    ''' <summary>
    ''' Returns True when at least one distinct ItemMac in EXTSUPERLIST has no BOXES row, or has a
    ''' BOXES row whose ScanState is StateIgnored. Any exception is traced and gives False, because
    ''' Result is preset to False.
    ''' </summary>
    Public Function ExtSuperList_MissingRecsExist() As Boolean
        Dim Result As Boolean
        Dim CmdStr As String
        Dim DupCount As Integer

        Try
            Result = False

            ' The LEFT OUTER JOIN leaves B.MacNum null for list rows with no box, so both cases
            ' are caught. DISTINCT counts each ItemMac once: three rows for one unknown box give a
            ' count of 1.
            CmdStr = "SELECT COUNT(*) FROM " &
                        "(SELECT DISTINCT A.ItemMac FROM " &
                            "EXTSUPERLIST AS A LEFT OUTER JOIN BOXES AS B " &
                            "ON A.ItemMac=B.MacNum " &
                            "WHERE (B.MacNum IS Null) OR " &
                            "(B.ScanState=" & CInt(ScanStates.StateIgnored) & "))"
            DupCount = ExecuteIntQuery(CmdStr)
            If (DupCount > 0) Then
                Result = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Moves EXTSUPERLIST references from OldMac to NewMac in both the ItemMac and MacNum columns,
    ''' then flags ExtSuperList boxes for update when needed. Returns False for blank input, a
    ''' failed delete, a failed flag step or an exception.
    ''' </summary>
    Public Function ExtSuperList_ReplaceDevice(OldMac As String, NewMac As String) As Boolean
        Dim CmdStr As String
        Dim NewMacStr As String
        Dim OldMacStr As String
        Dim Result As Boolean
        Dim UpdateSupers As Boolean
        Dim dbCmd As Common.DbCommand


        Dim DelBoxes As HashSet(Of String) = Nothing

        Try
            Result = True
            UpdateSupers = False
            ' Either MAC being Nothing, empty or whitespace stops the method before any statement
            ' runs.
            If (String.IsNullOrWhiteSpace(OldMac) Or String.IsNullOrWhiteSpace(NewMac)) Then
                Result = False
            Else
                'Must not assume that the given Mac str values have the right delimeter format
                OldMacStr = FixString(OldMac)
                NewMacStr = FixString(NewMac)

                dbCmd = GetDbCommand()
                Using dbCmd
                    If (Result) Then
                        ' Rows already held for NewMac are removed first, so rows renamed from
                        ' OldMac do not sit beside them. UpdateSupers is only raised if the delete
                        ' call leaves a non-empty DelBoxes set.
                        If (Not ExtSuperList_DeleteItems(NewMac, DelBoxes)) Then
                            Result = False
                        Else
                            If ((DelBoxes IsNot Nothing) AndAlso (DelBoxes.Count > 0)) Then
                                UpdateSupers = True
                            End If
                        End If
                    End If

                    If (Result) Then
                        CmdStr = ("UPDATE EXTSUPERLIST SET ItemMac='" & NewMacStr & "' WHERE (ItemMac='" & OldMacStr & "')")
                        dbCmd.CommandText = CmdStr
                        ' PerformCommand is read as a count of affected rows here. Zero renamed
                        ' rows leaves UpdateSupers as it was.
                        If (PerformCommand(dbCmd) > 0) Then
                            UpdateSupers = True
                        End If
                    End If

                    If (Result) Then
                        ' The MacNum rename runs with its row count ignored, so it can never raise
                        ' UpdateSupers on its own.
                        CmdStr = ("UPDATE EXTSUPERLIST SET MacNum='" & NewMacStr & "' WHERE (MacNum='" & OldMacStr & "')")
                        dbCmd.CommandText = CmdStr
                        PerformCommand(dbCmd)
                    End If

                    If (Result) Then
                        ' Renaming ItemMac rows, or removing rows that listed boxes, flags every
                        ' ExtSuperList box for update. A rename that only touches MacNum does not.
                        If ((UpdateSupers)) Then
                            'Set the UpdateRequired flag for boxes of this type
                            If (Not Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.ExtSuperList)) Then Result = False
                        End If
                    End If
                End Using
            End If

        Catch ex As Exception
            ' Statements that already ran before the exception are not undone here.
            Result = False
            Trace.WriteLine(ex.ToString())
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Synchronizes the whole list. An empty MAC and -1 for channel and input mean no narrowing,
    ''' and the changed-box list and change flag are thrown away.
    ''' </summary>
    Public Function ExtSuperList_Synchronize() As Boolean
        Dim ListChanged As Boolean
        Dim Result As Boolean
        Dim UpdateBoxes As List(Of String) = Nothing

        Try
            Result = ExtSuperList_Synchronize(String.Empty, -1, -1, UpdateBoxes, ListChanged)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Synchronizes only list rows and inputs for one box MAC, with no channel or input filter.
    ''' </summary>
    Public Function ExtSuperList_Synchronize(SingleMac As String) As Boolean
        Dim ListChanged As Boolean
        Dim Result As Boolean
        Dim UpdateBoxes As List(Of String) = Nothing

        Try
            Result = ExtSuperList_Synchronize(SingleMac, -1, -1, UpdateBoxes, ListChanged)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Narrows to one box and one BaseIndex. The channel filter is only applied when SingleMac is
    ''' not blank.
    ''' </summary>
    Public Function ExtSuperList_Synchronize(SingleMac As String, SingleChannel As Integer) As Boolean
        Dim ListChanged As Boolean
        Dim Result As Boolean
        Dim UpdateBoxes As List(Of String) = Nothing

        Try
            Result = ExtSuperList_Synchronize(SingleMac, SingleChannel, -1, UpdateBoxes, ListChanged)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Narrows to one box, BaseIndex and InputNum. A negative channel or input value turns that
    ''' filter off.
    ''' </summary>
    Public Function ExtSuperList_Synchronize(SingleMac As String, SingleChannel As Integer, SingleInput As Integer) As Boolean
        Dim ListChanged As Boolean
        Dim Result As Boolean
        Dim UpdateBoxes As List(Of String) = Nothing

        Try
            Result = ExtSuperList_Synchronize(SingleMac, SingleChannel, SingleInput, UpdateBoxes, ListChanged)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Same as the single-MAC form, but also hands back the boxes flagged for update and whether
    ''' any list row changed.
    ''' </summary>
    Public Function ExtSuperList_Synchronize(SingleMac As String, ByRef UpdateBoxes As List(Of String), ByRef ListChanged As Boolean) As Boolean
        Dim Result As Boolean
        Try
            Result = ExtSuperList_Synchronize(SingleMac, -1, -1, UpdateBoxes, ListChanged)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Adds a BaseIndex filter to the form above and returns the same outputs.
    ''' </summary>
    Public Function ExtSuperList_Synchronize(SingleMac As String, SingleChannel As Integer, ByRef UpdateBoxes As List(Of String), ByRef ListChanged As Boolean) As Boolean
        Dim Result As Boolean
        Try
            Result = ExtSuperList_Synchronize(SingleMac, SingleChannel, -1, UpdateBoxes, ListChanged)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Core synchronizer that every other overload calls. It runs the Missing pass and then the
    ''' Found pass over the boxes that qualify, and flags the collected boxes for update only when
    ''' some list row changed. Both passes run even if the first one fails, and the method returns
    ''' False if any step fails.
    ''' </summary>
    Public Function ExtSuperList_Synchronize(SingleMac As String, SingleChannel As Integer, SingleInput As Integer, ByRef UpdateBoxes As List(Of String), ByRef ListChanged As Boolean) As Boolean
        Dim AvailBoxes As HashSet(Of String)
        Dim BoxConds As BoxConditions
        Dim BoxRecs As List(Of dbBox) = Nothing
        Dim Result As Boolean
        Dim UpdateListChanged As Boolean


        Try
            Result = True
            ListChanged = False
            ' UpdateBoxes starts as a new empty list, so a caller's list is never merged into the
            ' result.
            UpdateBoxes = New List(Of String)

            'First, get the list of boxes that will be added to the Super List
            BoxConds = New BoxConditions
            ' Only boxes whose ScanState is StateLoaded and that match the ExtSuperList device
            ' condition count as available.
            BoxConds.UseScanState = True
            BoxConds.ScanState = ScanStates.StateLoaded
            BoxConds.DevCondition = DevConditionTypes.ExtSuperList
            If (Not Boxes_GetAll(BoxRecs, BoxConds)) Then
                Result = False
            Else
                ' With no qualifying boxes, every list row is deleted, whatever filter was given.
                ' ListChanged stays False in this branch.
                If (BoxRecs.Count = 0) Then
                    'No Boxes currently qualify for the Super List
                    '***** So, needs to have all records removed from the table
                    If (Not ExtSuperList_DeleteAll()) Then Result = False
                Else
                    'Get the list of qualifying and selected boxes for use by both the Missing and Found routines
                    AvailBoxes = New HashSet(Of String)
                    ' Boxes already marked UpdateRequired are left out. This lets the helpers stop
                    ' tracking once every remaining box is queued.
                    For Each TmpRec As dbBox In BoxRecs
                        If (Not TmpRec.UpdateRequired) Then
                            AvailBoxes.Add(TmpRec.MacNum)
                        End If
                    Next

                    'First, clear any rows that represent extended Supers that are no longer available
                    If (Not ExtSuperList_SynchMissingItems(SingleMac, SingleChannel, SingleInput, AvailBoxes, UpdateBoxes, UpdateListChanged)) Then
                        Result = False
                    Else
                        ' UpdateListChanged is shared by both helpers. Each helper resets it to
                        ' False at its start, so each test reads only that helper's own result.
                        If (UpdateListChanged) Then ListChanged = True
                    End If

                    'Next, find any new "Found" and mark the Box associated rows for Update
                    If (Not ExtSuperList_SynchFoundItems(SingleMac, SingleChannel, SingleInput, AvailBoxes, UpdateBoxes, UpdateListChanged)) Then
                        ' UpdateBoxes, as left by the Missing pass, is fed into the Found pass.
                        ' The Found pass seeds its own set from it, so the final list is the union
                        ' of both passes.
                        Result = False
                    Else
                        If (UpdateListChanged) Then ListChanged = True
                    End If

                    ' If neither pass saved a change, any collected MACs are dropped and no box
                    ' flag is written.
                    If (Not ListChanged) Then
                        UpdateBoxes.Clear()
                    Else
                        'Finally, write the update required values to Missing Devices
                        If (Not Boxes_SetUpdateRequired(True, UpdateBoxes)) Then Result = False
                    End If

                End If
            End If

        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString())
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Creates, refreshes or collapses EXTSUPERLIST rows for each active ExtSupervision input, so
    ''' that each input ends with at most one row carrying the all-zero MAC. It also collects
    ''' available boxes that need an update. All edits are made in memory and saved in one adapter
    ''' update at the end. An exception part way through therefore saves nothing and returns False.
    ''' </summary>
    Private Function ExtSuperList_SynchFoundItems(SingleMac As String, SingleChannel As Integer, SingleInput As Integer, AvailBoxes As HashSet(Of String), ByRef UpdateBoxes As List(Of String), ByRef ListChanged As Boolean) As Boolean
        Dim BoxMac As String
        Dim Chan As Integer
        Dim CmdStr As String
        Dim ItemMac As String
        Dim Input As Integer
        Dim BaseIdx As Integer
        Dim SyslogMsg As String
        Dim ExistMsg As String
        Dim Result As Boolean
        Dim TmpItemCount As Integer
        Dim HasBaseInput As Boolean
        Dim ChangesExist As Boolean
        Dim SyslogChanged As Boolean
        Dim DupRowFound As Boolean
        Dim WasSyslogChanged As Boolean
        Dim AddRow As DataRow
        Dim SelRows() As DataRow
        Dim MissingBoxes As HashSet(Of String)
        Dim UpdateBoxNums As HashSet(Of String)
        Dim FoundBoxNums As HashSet(Of String)
        Dim SyncTab As DataTable
        Dim SyncAdap As Common.DbDataAdapter
        Dim InputTab As DataTable
        Dim InAdap As Common.DbDataAdapter
        Dim reader As IEnumerator
        Dim X As Integer
        Dim Y As Integer

        Try
            Result = True
            ListChanged = False

            WasSyslogChanged = False
            SyslogChanged = False
            DupRowFound = False

            ' Only ExtSupervision inputs on boxes whose ScanState is StateLoaded are considered, optionally
            ' narrowed to one MAC, channel and input.
            CmdStr = "SELECT I.* FROM INPUTS AS I WHERE (I.[function]=" & CInt(InputFuncsStnd.ExtSupervision) _
                   & ") AND (EXISTS (SELECT B.MacNum FROM BOXES AS B WHERE (B.MacNum=I.MacNum) AND " _
                   & "(B.ScanState=" & CInt(ScanStates.StateLoaded) & "))) "

            ' The filters nest: BaseIndex is only added with a MAC, and InputNum only with a
            ' BaseIndex. A channel of 2 with a blank MAC filters nothing.
            If (Not String.IsNullOrWhiteSpace(SingleMac)) Then
                'Case where we are only dealing with one box edit at a time
                CmdStr = CmdStr & "AND (I.MacNum='" & FixString(SingleMac) & "') "
                If (SingleChannel >= 0) Then
                    CmdStr = CmdStr + "AND (I.BaseIndex=" & SingleChannel & ") "
                    If (SingleInput >= 0) Then
                        CmdStr = CmdStr & "AND (I.InputNum=" & SingleInput & ") "
                    End If
                End If
            End If

            ' The ordering makes the inputs of one box be processed together. Nothing below
            ' depends on it.
            CmdStr = CmdStr + "ORDER BY I.MacNum, I.BaseIndex, I.InputNum"

            InputTab = New DataTable("INPUTS")
            Using (InputTab)
                InAdap = GetDbDataAdapter(CmdStr)
                Using InAdap
                    InAdap.FillSchema(InputTab, SchemaType.Source)
                    InAdap.Fill(InputTab)
                    ' No matching inputs means the list table is never loaded. ListChanged stays
                    ' False and UpdateBoxes is left untouched.
                    If (InputTab.Rows.Count > 0) Then
                        'Now, get all the existing Super List members for all Inputs that qualify by having a "Found Box"
                        CmdStr = "SELECT * FROM EXTSUPERLIST "
                        ' The same scope is applied to the list rows through ItemMac, so only rows
                        ' that can match the loaded inputs are held.
                        If (Not String.IsNullOrWhiteSpace(SingleMac)) Then
                            'Case where we are only dealing with one box edit at a time
                            CmdStr = CmdStr & "WHERE (ItemMac='" & FixString(SingleMac) & "') "
                            If (SingleChannel >= 0) Then
                                CmdStr = CmdStr + "AND (BaseIndex=" & SingleChannel & ") "
                                If (SingleInput >= 0) Then
                                    CmdStr = CmdStr + "AND (InputNum=" & SingleInput & ") "
                                End If
                            End If
                        End If
                        ' Sorting by MacNum matters. Within one input, the text
                        ' "00-00-00-00-00-00" sorts ahead of other hex MAC strings, so an existing
                        ' all-zero row is met first and sets DupRowFound before any per-box row.
                        CmdStr = CmdStr + "ORDER BY ItemMac, BaseIndex, InputNum, MacNum"

                        SyncTab = New DataTable("EXTSUPERLIST")
                        Using (SyncTab)
                            SyncAdap = GetDbDataAdapter(CmdStr)
                            Using SyncAdap
                                SyncAdap.FillSchema(SyncTab, SchemaType.Source)
                                SyncAdap.Fill(SyncTab)

                                'Preset the lists of boxes to be used 
                                MissingBoxes = New HashSet(Of String)
                                FoundBoxNums = New HashSet(Of String)
                                ' A Nothing AvailBoxes is replaced by an empty set, which keeps
                                ' HasBaseInput False, so no box gets queued.
                                If (AvailBoxes Is Nothing) Then AvailBoxes = New HashSet(Of String)

                                If (UpdateBoxes Is Nothing) Then
                                    UpdateBoxNums = New HashSet(Of String)
                                Else
                                    ' The set is seeded with boxes already queued by the Missing
                                    ' pass, so they are never counted twice.
                                    UpdateBoxNums = New HashSet(Of String)(UpdateBoxes)
                                End If

                                HasBaseInput = False
                                ' Box tracking only runs while some available box is not yet
                                ' queued. For example, 5 available boxes with 5 queued turns it
                                ' off.
                                If ((AvailBoxes.Count > 0) AndAlso (UpdateBoxNums.Count < AvailBoxes.Count)) Then
                                    HasBaseInput = True
                                End If

                                'Process for all found inputs
                                reader = InputTab.Rows.GetEnumerator()
                                Do While (reader.MoveNext())
                                    ' AddRow holds the input row here and is reused for list rows
                                    ' below. The input's values are copied to locals first for
                                    ' that reason.
                                    AddRow = CType(reader.Current, DataRow)

                                    WasSyslogChanged = False
                                    DupRowFound = False

                                    BoxMac = CStr(AddRow("MacNum"))
                                    BaseIdx = CInt(AddRow("BaseIndex"))
                                    Input = CInt(AddRow("InputNum"))
                                    Chan = CInt(AddRow("Channel"))
                                    ' A null in any of these input columns makes CStr or CInt
                                    ' throw, which ends the whole pass with nothing saved.
                                    SyslogMsg = CStr(AddRow("SyslogMsg"))

                                    ' Inputs with a blank MAC or a negative BaseIndex or InputNum
                                    ' are skipped, with no row added or removed.
                                    If ((Not String.IsNullOrWhiteSpace(BoxMac) And (BaseIdx >= 0) And (Input >= 0))) Then
                                        '**************************************
                                        'First, find and update duplicate matches to the inputs
                                        SelRows = Nothing
                                        MissingBoxes.Clear()
                                        FoundBoxNums.Clear()
                                        CmdStr = "(ItemMac='" & FixString(BoxMac) & "') AND " &
                                                 "(BaseIndex=" & BaseIdx & ") AND (InputNum=" & Input & ")"
                                        ' DataTable.Select matches against the in-memory copy.
                                        ' Rows deleted earlier in this pass are not returned.
                                        SelRows = SyncTab.Select(CmdStr)
                                        TmpItemCount = SelRows.Length
                                        If (TmpItemCount > 0) Then
                                            For X = 0 To (TmpItemCount - 1)
                                                AddRow = SelRows(X)

                                                ' ChangesExist starts True, meaning that this row
                                                ' already holds the input's channel and message. It
                                                ' is cleared when a value differs or the row is
                                                ' deleted.
                                                ChangesExist = True
                                                ' MacNum is read before any Delete, because a
                                                ' deleted DataRow's current values can no longer be
                                                ' read.
                                                ItemMac = CStr(AddRow("MacNum"))
                                                ' A negative channel or an empty message means the
                                                ' input is inactive, so every list row for it is
                                                ' removed.
                                                If ((Chan < 0) Or String.IsNullOrWhiteSpace(SyslogMsg)) Then
                                                    AddRow.Delete()
                                                    SyslogChanged = True
                                                    ChangesExist = False
                                                Else
                                                    'If there is an entry already with this same matching input, flag that it exists but
                                                    'only change it if there were other differences
                                                    Y = CInt(AddRow("Channel"))
                                                    ExistMsg = CStr(AddRow("SyslogMsg"))
                                                    If (Y <> Chan) Then
                                                        ChangesExist = False
                                                    Else
                                                        If (StrComp(ExistMsg, SyslogMsg) <> 0) Then
                                                            ChangesExist = False
                                                        End If
                                                    End If

                                                    ' An existing all-zero row is kept. It is only
                                                    ' rewritten when its channel or message differs from
                                                    ' the input's.
                                                    If (ItemMac = "00-00-00-00-00-00") Then
                                                        DupRowFound = True
                                                        If (Not ChangesExist) Then
                                                            SyslogChanged = True
                                                            AddRow("Channel") = Chan
                                                            AddRow("SyslogMsg") = SyslogMsg
                                                        End If
                                                    Else
                                                        SyslogChanged = True
                                                        ' Per-box rows collapse into one all-zero row. For
                                                        ' rows AA-… and BB-… with no zero row, AA is deleted
                                                        ' and BB is renamed to the zero MAC. If a zero row
                                                        ' came first, both are deleted.
                                                        If ((X <> (TmpItemCount - 1)) Or DupRowFound) Then
                                                            AddRow.Delete()
                                                        Else
                                                            'This means keep the final entry and set it to the base Mac address
                                                            WasSyslogChanged = True
                                                            DupRowFound = True
                                                            AddRow("MacNum") = "00-00-00-00-00-00"
                                                            If (Not ChangesExist) Then
                                                                AddRow("Channel") = Chan
                                                                AddRow("SyslogMsg") = SyslogMsg
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                                'ChangesExist Flag means that the expected values already exist and this box doesn't need an update
                                                If (HasBaseInput) Then
                                                    ' ItemMac still holds the row's MacNum from before
                                                    ' any rename. An outdated all-zero row queues every
                                                    ' available box, a matching per-box row counts that
                                                    ' box as found, and an outdated one counts it as
                                                    ' missing.
                                                    If (ItemMac = "00-00-00-00-00-00") Then
                                                        'This applies regardless of whether or not there were changes
                                                        If (Not ChangesExist) Then
                                                            'All Boxes still need an update
                                                            MissingBoxes = New HashSet(Of String)(AvailBoxes)
                                                        End If
                                                    ElseIf (ChangesExist) Then
                                                        FoundBoxNums.Add(ItemMac)
                                                        MissingBoxes.Remove(ItemMac)
                                                    Else
                                                        MissingBoxes.Add(ItemMac)
                                                        FoundBoxNums.Remove(ItemMac)
                                                    End If
                                                End If
                                            Next
                                        End If

                                        'Second, add new entries if needed and UpdateRequired flags as appropriate
                                        If (Not DupRowFound) And (Not WasSyslogChanged) Then
                                            ' An active input with no usable existing row gets a
                                            ' fresh all-zero row. For an inactive input all of its
                                            ' rows were deleted above and nothing is added.
                                            If (Chan >= 0) And (Not String.IsNullOrWhiteSpace(SyslogMsg)) Then
                                                AddRow = SyncTab.NewRow()
                                                AddRow("MacNum") = "00-00-00-00-00-00"
                                                AddRow("ItemMac") = BoxMac
                                                AddRow("BaseIndex") = BaseIdx
                                                AddRow("InputNum") = Input
                                                AddRow("Channel") = Chan
                                                AddRow("SyslogMsg") = SyslogMsg
                                                SyncTab.Rows.Add(AddRow)
                                                SyslogChanged = True
                                                WasSyslogChanged = True
                                            End If
                                        End If

                                        'Third, The Missing Boxes list needs to be reduced by the Found list and added to the Update List 
                                        If (HasBaseInput And WasSyslogChanged) Then
                                            ' A new or converted all-zero row affects every box,
                                            ' so each available box not counted as found is
                                            ' treated as missing.
                                            For Each ItemMac In AvailBoxes
                                                If (Not FoundBoxNums.Contains(ItemMac)) Then
                                                    'This Mac wasn't found
                                                    MissingBoxes.Add(ItemMac)
                                                End If
                                            Next
                                        End If
                                        If (HasBaseInput) Then
                                            ' Only MACs that are both missing and in AvailBoxes
                                            ' get queued, so boxes already flagged UpdateRequired
                                            ' are never added again.
                                            If (MissingBoxes.Count > 0) Then
                                                For Each ItemMac In MissingBoxes
                                                    'If Missing now, add the Box Mac to the collection if it isn't already in it
                                                    If (Not UpdateBoxNums.Contains(ItemMac)) Then
                                                        If (AvailBoxes.Contains(ItemMac)) Then
                                                            'Add the Mac to the Absent Devices collection
                                                            UpdateBoxNums.Add(ItemMac)
                                                        End If
                                                    End If
                                                Next

                                                'At this point, we reset the HasBaseInput flag if all boxes are in the UpdateBoxNums list
                                                If (UpdateBoxNums.Count >= AvailBoxes.Count) Then HasBaseInput = False
                                            End If
                                        End If
                                    End If
                                Loop

                                ' Nothing is written unless a row was deleted, changed or added.
                                ' The command builder derives insert, update and delete statements
                                ' from the EXTSUPERLIST schema loaded above.
                                If (SyslogChanged) Then
                                    Using CommB As Common.DbCommandBuilder = GetDbCommandBuilder(SyncAdap)
                                        SyncAdap.InsertCommand = CommB.GetInsertCommand()
                                        SyncAdap.UpdateCommand = CommB.GetUpdateCommand()
                                        SyncAdap.DeleteCommand = CommB.GetDeleteCommand()
                                        PerformUpdate(SyncAdap, SyncTab)

                                        ListChanged = True
                                        ' UpdateBoxes is only replaced after a save. Without one,
                                        ' the caller's incoming list is kept as it was.
                                        UpdateBoxes = UpdateBoxNums.ToList
                                    End Using
                                End If
                            End Using
                        End Using
                    End If
                End Using
            End Using

        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString())
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Deletes EXTSUPERLIST rows on StateLoaded boxes whose input no longer qualifies, and adds the
    ''' boxes those rows covered to the update list. Deletions are saved in one adapter update.
    ''' ListChanged is True only when at least one row was selected.
    ''' </summary>
    Private Function ExtSuperList_SynchMissingItems(SingleMac As String, SingleChannel As Integer, SingleInput As Integer, AvailBoxes As HashSet(Of String), ByRef UpdateBoxes As List(Of String), ByRef ListChanged As Boolean) As Boolean
        Dim CmdStr As String
        Dim TmpMac As String
        Dim dbAdap As Common.DbDataAdapter
        Dim HasBaseInput As Boolean
        Dim Result As Boolean
        Dim AbsentTab As DataTable
        Dim DelSuperRec As DataRow
        Dim reader As IEnumerator
        Dim MissingBoxes As HashSet(Of String)


        Try
            Result = True
            ListChanged = False
            HasBaseInput = False

            ' This selects rows whose box is StateLoaded but whose input is no longer an ExtSupervision input
            ' with a channel >= 0 and a non-empty message. Rows for boxes that are not StateLoaded are
            ' left in place.
            CmdStr = "SELECT A.* FROM " &
                        "EXTSUPERLIST AS A WHERE " &
                        "(EXISTS " &
                            "(SELECT B.MacNum FROM BOXES AS B WHERE " &
                            "(B.MacNum=A.ItemMac) AND " &
                            "(B.ScanState=" & CInt(ScanStates.StateLoaded) & "))) AND " &
                        "(NOT EXISTS " &
                            "(SELECT I.MacNum FROM INPUTS AS I WHERE " &
                            "(I.MacNum=A.ItemMac) AND " &
                            "(I.BaseIndex=A.BaseIndex) AND " &
                            "(I.InputNum=A.InputNum) AND " &
                            "(I.[function]=" & CInt(InputFuncsStnd.ExtSupervision) & ") AND " &
                            "(I.Channel >= 0) AND " &
                            "(I.SyslogMsg <> '')" &
                            ")" &
                        ") "    'Or it can still be actively found such that it "might" now be an active input
            ' The same nested filters as the Found pass. Channel applies only with a MAC, and
            ' input only with a channel.
            If (Not String.IsNullOrWhiteSpace(SingleMac)) Then
                CmdStr = CmdStr + "AND (A.ItemMac='" & FixString(SingleMac) & "') "
                If (SingleChannel >= 0) Then
                    CmdStr = CmdStr + "AND (A.BaseIndex=" & SingleChannel & ") "
                    If (SingleInput >= 0) Then
                        CmdStr = CmdStr + "AND (A.InputNum=" & SingleInput & ") "
                    End If
                End If
            End If
            CmdStr = CmdStr + "ORDER BY A.ItemMac, A.BaseIndex, A.InputNum, A.MacNum"

            AbsentTab = New DataTable("EXTSUPERLIST")
            Using (AbsentTab)
                dbAdap = GetDbDataAdapter(CmdStr)
                Using dbAdap
                    dbAdap.FillSchema(AbsentTab, SchemaType.Source)
                    dbAdap.Fill(AbsentTab)

                    ' No stale rows means no save. ListChanged stays False and UpdateBoxes keeps
                    ' whatever the caller passed.
                    If (AbsentTab.Rows.Count > 0) Then
                        If (AvailBoxes Is Nothing) Then AvailBoxes = New HashSet(Of String)
                        If (UpdateBoxes Is Nothing) Then
                            MissingBoxes = New HashSet(Of String)
                        Else
                            ' The set is seeded with the caller's queued boxes, so the returned
                            ' list is a superset of what came in.
                            MissingBoxes = New HashSet(Of String)(UpdateBoxes)
                        End If

                        'Might consider reducing the boxes that have been recorded as requiring updates from the
                        'total available before pursuing the full list for the purpose of adding additional boxes
                        If ((AvailBoxes.Count > 0) AndAlso (MissingBoxes.Count < AvailBoxes.Count)) Then HasBaseInput = True

                        ' Every selected row is deleted whether or not box tracking is still on.
                        ' Tracking only decides which boxes get queued.
                        reader = AbsentTab.Rows.GetEnumerator()
                        Do While (reader.MoveNext())
                            DelSuperRec = CType(reader.Current, DataRow)
                            ' The MAC is copied before Delete, because the deleted row can no
                            ' longer be read.
                            TmpMac = CStr(DelSuperRec("MacNum"))
                            DelSuperRec.Delete()

                            If (HasBaseInput) Then
                                ' A stale all-zero row covered every box, so all available boxes
                                ' are queued and tracking stops.
                                If (TmpMac = "00-00-00-00-00-00") Then
                                    'This case handles having the Broadcast Mac address in a Found input
                                    MissingBoxes = New HashSet(Of String)(AvailBoxes)
                                    HasBaseInput = False
                                Else
                                    'Add this item to the "Missing Boxes" to be updated collection as long as it is also in the "possible updates" list
                                    If (Not MissingBoxes.Contains(TmpMac)) Then
                                        'If Missing now, add the Box Mac to the collection if it isn't already in it
                                        If (AvailBoxes.Contains(TmpMac)) Then
                                            'Add the Mac to the Absent Devices collection
                                            MissingBoxes.Add(TmpMac)
                                            ' Once every available box is queued, later rows
                                            ' cannot add anything, so tracking is switched off.
                                            If (MissingBoxes.Count >= AvailBoxes.Count) Then HasBaseInput = False
                                        End If
                                    End If
                                End If
                            End If
                        Loop

                        ' Only a delete command is built, because this pass never inserts or edits
                        ' rows.
                        Using CommB As Common.DbCommandBuilder = GetDbCommandBuilder(dbAdap)
                            dbAdap.DeleteCommand = CommB.GetDeleteCommand()
                            PerformUpdate(dbAdap, AbsentTab)
                            ListChanged = True
                            ' UpdateBoxes becomes the seeded set plus the boxes found here.
                            UpdateBoxes = MissingBoxes.ToList()
                        End Using
                    End If

                End Using
            End Using

        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString())
        End Try

        Return Result
    End Function

#End Region

#Region "Failover Table... "

    ''' <summary>
    ''' Inserts or updates the single FAILOVER row keyed by the record's MacNum, copying IsPrimary,
    ''' VHID, VirtualIP, PeerIP and PeerHost. A Nothing record writes nothing and returns True.
    ''' </summary>
    Public Function Failover_AddEdit(ItemRec As dbFailover) As Boolean
        Dim AddRec As Boolean
        Dim CmdStr As String
        Dim TmpRow As DataRow
        Dim FailTab As DataTable
        Dim FailAdap As Common.DbDataAdapter
        Dim Result As Boolean

        Try
            Result = True
            If (ItemRec IsNot Nothing) Then
                ' Len treats a Nothing string as length 0, so a missing MacNum is rejected the
                ' same way as an empty one.
                If (Len(ItemRec.MacNum) = 0) Then
                    Result = False
                Else
                    CmdStr = "SELECT * FROM FAILOVER WHERE (MacNum='" & FixString(ItemRec.MacNum) & "')"
                    FailTab = New DataTable("FAILOVER")
                    Using (FailTab)
                        FailAdap = GetDbDataAdapter(CmdStr)
                        Using FailAdap
                            FailAdap.FillSchema(FailTab, SchemaType.Source)
                            FailAdap.Fill(FailTab)
                            ' No row for the MAC means a new row is built. Otherwise the first
                            ' loaded row is edited in place.
                            If (FailTab.Rows.Count = 0) Then
                                AddRec = True
                                TmpRow = FailTab.NewRow()
                                TmpRow("MacNum") = ItemRec.MacNum
                            Else
                                TmpRow = FailTab.Rows(0)
                            End If
                            TmpRow("IsPrimary") = ItemRec.IsPrimary
                            TmpRow("VHID") = ItemRec.VHID
                            TmpRow("VirtualIP") = ItemRec.VirtualIP
                            TmpRow("PeerIP") = ItemRec.PeerIP
                            TmpRow("PeerHost") = ItemRec.PeerHost

                            ' Only the command needed for this case is generated. A new row is
                            ' added to the table only after all its fields are set.
                            Using CommB As Common.DbCommandBuilder = GetDbCommandBuilder(FailAdap)
                                If (AddRec) Then
                                    FailTab.Rows.Add(TmpRow)
                                    FailAdap.InsertCommand = CommB.GetInsertCommand()
                                Else
                                    FailAdap.UpdateCommand = CommB.GetUpdateCommand()
                                End If
                                PerformUpdate(FailAdap, FailTab)
                            End Using
                        End Using
                    End Using
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Result = False
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Deletes every FAILOVER row for the MAC. It returns True even when no row matched, and False
    ''' only if an exception occurs.
    ''' </summary>
    Public Function Failover_Delete(MacNum As String) As Boolean
        Dim CmdStr As String
        Dim Result As Boolean

        Try
            CmdStr = "DELETE FROM FAILOVER WHERE MacNum='" & FixString(MacNum) & "'"
            PerformCommand(CmdStr)
            Result = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Result = False
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Loads FAILOVER rows into a new dictionary keyed by MacNum, adding DevType from BOXES. On any
    ''' failure the dictionary is emptied and False is returned.
    ''' </summary>
    Public Function Failover_GetAll(ByRef FailRecs As Dictionary(Of String, dbFailover)) As Boolean
        Dim CmdStr As String
        Dim Result As Boolean
        Dim FailTab As DataTable
        Dim TmpRow As DataRow
        Dim ItemRec As dbFailover
        Dim KeyVal As String
        Dim reader As IEnumerator

        Try
            Result = True
            FailRecs = New Dictionary(Of String, dbFailover)
            ' The INNER JOIN drops failover rows whose MAC has no BOXES row, so those rows never
            ' reach the dictionary.
            CmdStr = "SELECT A.*, B.DevType FROM FAILOVER AS A " &
                     "INNER JOIN BOXES AS B ON " &
                     "A.MacNum=B.MacNum " &
                     "ORDER BY A.MacNum"
            FailTab = FillDataTable("FAILOVER", CmdStr)
            Using (FailTab)
                reader = FailTab.Rows.GetEnumerator()
                Do While (reader.MoveNext())
                    TmpRow = CType(reader.Current, DataRow)
                    ItemRec = New dbFailover

                    KeyVal = CStr(TmpRow("MacNum"))
                    ItemRec.MacNum = KeyVal
                    ItemRec.IsPrimary = CBool(TmpRow("IsPrimary"))
                    ItemRec.VHID = CInt(TmpRow("VHID"))
                    ItemRec.VirtualIP = CStr(TmpRow("VirtualIP"))
                    ItemRec.PeerIP = CStr(TmpRow("PeerIP"))
                    ItemRec.PeerHost = CStr(TmpRow("PeerHost"))
                    ItemRec.DevType = CInt(TmpRow("DevType"))
                    ' A MAC seen twice makes Dictionary.Add throw, which sends control to the
                    ' failure path.
                    FailRecs.Add(KeyVal, ItemRec)
                Loop
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Result = False
        Finally
            ' Clearing in Finally means a caller never sees a partly filled dictionary after
            ' False.
            If (Not Result) Then FailRecs.Clear()
        End Try

        Return Result
    End Function

#End Region

End Class
