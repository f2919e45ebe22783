Imports Nortavio.Common

Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport.MiscSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "DialCode Support"

    'Returns true if function execution success; false if any problem encountered during execution
    Private Function DialCodes_CheckItemLengths(ByRef InvalidCodes As List(Of dbCodeItem),
                                                ByVal CodeLength As Integer,
                                                ByVal MustEqualLength As Boolean,
                                                ByVal TableName As String,
                                                ByVal FieldName As String,
                                                ByVal ExcludeStr As String,
                                                ByVal CodeType As CodeTypes,
                                                ByVal CondType As DevConditionTypes) As Boolean
        ' Collects rows of TableName whose FieldName fails the length test for CodeType.
        ' InvalidCodes is always replaced with a new list. It can hold items even when False is
        ' returned, since neither a failed feature lookup nor an exception removes rows already
        ' added.
        Try
            Dim Success As Boolean
            Dim Qry As String
            Dim MacNum As String
            Dim DialCode As String
            Dim Channel As Integer
            Dim DevType As Integer
            Dim InFunc As Integer
            Dim FullFieldName As String
            Dim Condition As String
            Dim GotChannelAutoDestCode As Boolean
            Dim GotIOAutoDestCode As Boolean
            Dim GotInputCallFwdCode As Boolean
            Dim GotSuperVisCode As Boolean
            Dim UseDevConds As Boolean
            Dim GotCodeXferCode As Boolean
            Dim GotCallFwdCode As Boolean
            Dim GotProcCode As Boolean
            Dim GotPresetCode As Boolean
            Dim GotPhoneBookCode As Boolean
            Dim GotIOCode As Boolean
            Dim ItemType As CodeListItemTypes
            Dim SpecFeatures As List(Of FeatureTypes)
            Dim ItemList As HashSet(Of String)
            Dim DevSets As Dictionary(Of String, FeatureSet) = Nothing
            Dim Dt As DataTable
            Dim Dr As DataRow
            Dim Item As dbCodeItem
            Dim SoftVers As Version
            Dim DevSet As FeatureSet
            Dim ConfigStyle As InputConfigStyles
            Dim ValidEntry As Boolean
            Success = False
            GotChannelAutoDestCode = False
            GotIOAutoDestCode = False
            GotInputCallFwdCode = False
            GotSuperVisCode = False
            GotCodeXferCode = False
            GotCallFwdCode = False
            GotProcCode = False
            GotPresetCode = False
            GotPhoneBookCode = False
            GotIOCode = False
            UseDevConds = False
            SpecFeatures = New List(Of FeatureTypes)
            InvalidCodes = New List(Of dbCodeItem)
            InvalidCodes.Clear()
            Qry = ""

            'Prepare for Query
            FullFieldName = "A." & FieldName
            ' Each CodeType sets exactly one Got flag, and the ElseIf chain below relies on that
            ' to pick the query. Types not listed here, such as CallList, fall through to the
            ' DISTINCT query with no device join.
            Select Case CodeType
                Case CodeTypes.ChannelCode,
                    CodeTypes.AudioCodeTrans,
                    CodeTypes.ModuleAudio,
                    CodeTypes.DynamicExpansionInput,
                    CodeTypes.DynamicExpansionInputModule,
                    CodeTypes.InputSupervisory
                    GotChannelAutoDestCode = True
                    UseDevConds = True
                    ' These two types are later checked per channel with ChannelHasAutoDest, which
                    ' is given each device's FeatureSet built from these features.
                    If (CodeType = CodeTypes.AudioCodeTrans) Or (CodeType = CodeTypes.DynamicExpansionInputModule) Then
                        SpecFeatures.Add(FeatureTypes.CodeTransmit)
                        SpecFeatures.Add(FeatureTypes.MultiSelect)
                        SpecFeatures.Add(FeatureTypes.SubscribeCodes)
                    End If
                Case CodeTypes.IOCodeSet
                    GotIOCode = True
                    UseDevConds = True
                Case CodeTypes.InputCallFwd
                    GotInputCallFwdCode = True
                    UseDevConds = True
                Case CodeTypes.MonitorLED,
                    CodeTypes.MonitorTransfer,
                    CodeTypes.MonitorCallFwd
                    GotSuperVisCode = True
                    UseDevConds = True
                    ' Fetched so the row loop can pass each device's FeatureSet to
                    ' GetInputConfigStyle.
                    SpecFeatures.Add(FeatureTypes.MultiSelect)
                    SpecFeatures.Add(FeatureTypes.SubscribeCodes)
                Case CodeTypes.CallFwd,
                    CodeTypes.DynamicExpansionCallFwd
                    GotCallFwdCode = True
                    UseDevConds = True
                Case CodeTypes.IOAutoDest
                    GotIOAutoDestCode = True
                    UseDevConds = True
                Case CodeTypes.ModuleIOCodeSet,
                    CodeTypes.DynamicExpansionCodeSet,
                    CodeTypes.ThreatProcedure
                    GotIOCode = True
                Case CodeTypes.SPInputProcExecGroupID
                    GotIOCode = True
                    UseDevConds = True
                Case CodeTypes.PhoneBook,
                    CodeTypes.SPInputProcExecDI,
                    CodeTypes.SPInputProcExecNoDI
                    GotPhoneBookCode = True
                Case CodeTypes.Preset
                    GotPresetCode = True
                Case CodeTypes.CodeTransmit
                    GotCodeXferCode = True
                Case CodeTypes.ProcedureSteps,
                    CodeTypes.SPInputProcExecution
                    GotProcCode = True
            End Select

            'Performance enhancement: Rather than trying to get device features one at a time
            '(which turned out to be wasted time because the data would have to be read from
            'the database for each device), go to the database once to initially retrieve the
            'settings for all devices that will qualify for this function. Then, flag the
            'specific settings to be tracked, saving each setting as we move from record to record.
            'It is much more expensive to look for individual device features amongst different
            'devices when fetching data using the DataReader method...even moreso if using the
            'Jet provider as opposed to SQL. All that back and forth processing takes eons.

            'Note: This function executes in Jet now, so DISTINCT is not allowed in most
            '      instances; only possibly for target fields >255 characters. So far the
            '      target field being used in this function isn't that big. If it were,
            '      DISTINCT wouldn't be allowed on device data queries...only item tables.
            '      That's why on the devices unique items irrelevant or not this code has
            '      to compensate for additional duplicate entries since grouping not used.
            If GotChannelAutoDestCode Then
                ' Fields selected not distinct could lead to additional duplicate entries.
                Qry = "SELECT A.MacNum, A.Channel, " & FullFieldName & ", B.DevType, B.SoftwareMajor, " &
                      "B.SoftwareMinor, B.SoftwareBuild FROM " & TableName & " AS A INNER JOIN " &
                      "BOXES AS B ON A.MacNum=B.MacNum "
            ElseIf GotSuperVisCode Or GotCallFwdCode Or GotInputCallFwdCode Then
                ' A.* is needed because the row loop reads function, BaseIndex and InputNum, and
                ' which of these exist differs by table.
                Qry = "SELECT A.*, B.DevType, B.SoftwareMajor, B.SoftwareMinor, " &
                      "B.SoftwareBuild FROM " & TableName & " AS A INNER JOIN BOXES AS B " &
                      "ON A.MacNum=B.MacNum "
            ElseIf GotIOAutoDestCode Then
                ' Fields selected not distinct could lead to additional duplicate entries.
                Qry = "SELECT A.MacNum, A.RelayNum, " & FullFieldName & ", B.DevType, B.SoftwareMajor, " &
                      "B.SoftwareMinor, B.SoftwareBuild FROM " & TableName & " AS A INNER JOIN " &
                      "BOXES AS B ON A.MacNum=B.MacNum "
            ElseIf GotIOCode Then
                ' Fields selected not distinct could lead to additional duplicate entries.
                Qry = "SELECT A.MacNum, " & FullFieldName & ", B.DevType FROM " & TableName & " AS A INNER JOIN " &
                      "BOXES AS B ON A.MacNum=B.MacNum "
            ElseIf GotPhoneBookCode Then
                ' The left join keeps items whose ItemMac has no BOXES row. DevType comes from the
                ' item table, and the ScanState test below accepts a null for those items.
                Qry = "SELECT DISTINCT A.ItemMac, A.ItemIndex, A.DevType, " & FullFieldName & " " &
                      "FROM " & TableName & " AS A LEFT OUTER JOIN BOXES AS B ON A.ItemMac=B.MacNum "
            ElseIf GotPresetCode Then
                ' Presets use no BOXES join, so their items carry no DevType.
                Qry = "SELECT DISTINCT A.ItemMac, A.ItemIndex, " & FullFieldName & " " &
                      "FROM " & TableName & " AS A "
            ElseIf GotCodeXferCode Then
                Qry = "SELECT A.MacNum, A.ItemIndex, " & FullFieldName & ", B.DevType FROM " &
                      TableName & " AS A INNER JOIN BOXES AS B ON A.MacNum=B.MacNum "
            ElseIf GotProcCode Then
                Qry = "SELECT A.MacNum, A.ItemIndex, " & FullFieldName & ", B.DevType FROM " &
                      TableName & " AS A INNER JOIN BOXES AS B ON A.MacNum=B.MacNum "
            Else
                ' CallList also selects DialCode because the target field may differ from it, and
                ' the row loop stores DialCode as the current code.
                If CodeType = CodeTypes.CallList Then
                    ' Bandaid to ensure that only duplicate records are removed if the target field is the display name.
                    ' Otherwise, allow the original code to do that with DISTINCT record qualifiers.
                    Qry = "SELECT DISTINCT A.DialCode, " & FullFieldName & " FROM " & TableName & " AS A "

                Else
                    Qry = "SELECT DISTINCT " & FullFieldName & " FROM " & TableName & " AS A "
                End If
            End If

            ' An empty condition leaves Success False, so no query runs and False is returned.
            Condition = DialCodes_GetLengthCondition(FullFieldName, CodeLength, MustEqualLength)
            If Len(Qry) > 0 And Len(Condition) > 0 Then
                Success = True
                Qry = Qry & "WHERE " & Condition & " "
                Select Case CodeType
                    Case CodeTypes.MonitorLED
                        ' MonitorLED is limited to Monitor-function inputs here, which is why the
                        ' row loop applies the auto-destination check only to the other two
                        ' monitor types.
                        Qry = Qry & "AND (A.function=" & CType(InputFuncsStnd.Monitor, Integer) & ") "
                    Case CodeTypes.InputSupervisory, CodeTypes.InputCallFwd
                        Qry = Qry & "AND " & BoolCond("A.Supervised", True) & " "
                    Case CodeTypes.SPInputProcExecGroupID
                        ' Ensures only procedures with step actions handling the GroupID code field will be qualified.
                        Qry = Qry & "AND " & BoolCond("A.GfSupervision", True) & " "
                    Case CodeTypes.IOCodeSet
                        ' IO code sets count only for Dio items on devices that have a time-based
                        ' supervision entry.
                        Qry = Qry & "AND (A.ItemType=" & CType(CodeListItemTypes.IOControl, Integer) & ") " &
                                    "AND (EXISTS (SELECT * FROM DEVSUPERPROPS AS C " &
                                    "WHERE (C.MacNum=A.MacNum) AND (C.SuperMode=" &
                                    CType(DevSuperModes.TimeBased, Integer) & "))) "
                    Case CodeTypes.CallFwd
                        Qry = Qry & "AND " & BoolCond("A.DestGroup", False) & " "
                    Case CodeTypes.DynamicExpansionCallFwd
                        'Bug_907
                        Qry = Qry & "AND " & BoolCond("A.DestGroup", True) & " "

                End Select

                If UseDevConds Then
                    ' AnyDevice adds no device filter. A filter that builds empty counts as a failure
                    ' rather than being dropped, so the query is never widened to all devices.
                    If CondType <> DevConditionTypes.AnyDevice Then
                        Condition = ""
                        Condition = DevConds_Build(New DevConditionParams("B", CondType))
                        If Len(Condition) = 0 Then
                            Success = False
                        Else
                            Qry = Qry & "AND " & Condition & " "
                        End If
                    End If
                End If

                If GotPhoneBookCode Then
                    ItemType = DeviceInfo.GetCodeListItemType(CodeType)
                    ' Items of devices in the StateRemoved scan state are skipped. A null ScanState
                    ' means no BOXES row matched, and such an item is kept.
                    Qry = Qry & "AND (A.ItemType=" & CType(ItemType, Integer) & ") AND ((B.ScanState IS Null) OR (B.ScanState <> " & CType(ScanStates.StateRemoved, Integer) & ")) "
                End If
                If GotProcCode Then
                    ItemType = DeviceInfo.GetCodeListItemType(CodeType)
                    Qry = Qry & "AND (A.ItemType=" & CType(ItemType, Integer) & ") "
                End If

                If Len(ExcludeStr) > 0 Then
                    ' A value equal to ExcludeStr is never reported; it passes through FixString
                    ' before being quoted.
                    Qry = Qry & "AND (" & FullFieldName & " <> '" & FixString(ExcludeStr) & "') "
                End If
                ' Channel is the only type whose blank codes stay eligible; for all other types an
                ' unset code is not treated as a wrong length.
                If CodeType <> CodeTypes.ChannelCode Then
                    Qry = Qry & "AND (" & FullFieldName & " <> '') "
                End If
                ' Secondary keys keep rows for the same code and device adjacent, since the
                ' non-DISTINCT queries can return duplicates.
                Qry = Qry & "ORDER BY " & FullFieldName
                'when 'SELECT *', continue to allow the original code to remove duplicate records with DISTINCT record qualifiers.
                'when no 'SELECT *', result should be ordered to ensure proper distinction at the front end.
                If GotChannelAutoDestCode Then
                    Qry = Qry & ", A.MacNum, A.Channel"
                ElseIf GotInputCallFwdCode Then
                    Qry = Qry & ", A.MacNum, A.BaseIndex"
                ElseIf GotSuperVisCode Then
                    Qry = Qry & ", A.MacNum, A.BaseIndex, A.InputNum"
                ElseIf GotCallFwdCode Then
                    Qry = Qry & ", A.MacNum, A.InputNum"
                ElseIf GotIOAutoDestCode Then
                    Qry = Qry & ", A.MacNum, A.RelayNum"
                ElseIf GotIOCode Then
                    Qry = Qry & ", A.MacNum"
                ElseIf GotPhoneBookCode Then
                    Qry = Qry & ", A.ItemMac, A.ItemIndex"
                ElseIf GotPresetCode Then
                    Qry = Qry & ", A.ItemMac, A.ItemIndex"
                ElseIf GotProcCode Then
                    Qry = Qry & ", A.MacNum, A.ItemIndex"
                ElseIf GotCodeXferCode Then
                    Qry = Qry & ", A.MacNum, A.ItemIndex"
                End If
            End If

            If Not Success Then
                ' problem somewhere in code above that prevented looking for evidence of
                ' specific device settings, and no need to qualify individual items further
                GoTo EarlyExit
            End If

            ' The table is disposed in Finally whether or not the row loop fails.
            Dt = FillDataTable(TableName, Qry)
            Try
                If Dt.Rows.Count > 0 Then

                    ' Features are fetched once for all devices in the result. With no special
                    ' features DevSets stays Nothing and every row gets a Nothing FeatureSet.
                    If SpecFeatures.Count > 0 Then
                        ' scan through devices selected for this function and get the special features

                        ' consider more than just the distinct device info of boxes that meet
                        ' the qualifications (one device may have >1 item that belongs in list)
                        ItemList = New HashSet(Of String)

                        ' include every distinct device that provides items to potential list
                        For Each Dr In Dt.Rows
                            ' One device can supply several rows, and the HashSet keeps each
                            ' MacNum only once.
                            MacNum = CStr(Dr.Item("MacNum"))
                            ItemList.Add(MacNum)
                        Next

                        ' verify that BoxFeatures() is filled for all devices in the ItemList from above
                        If Not Features_GetMultiSet(DevSets, SpecFeatures, ItemList, False) Then
                            ' A failed lookup does not stop the row loop. Rows are still
                            ' collected, but the function returns False.
                            Success = False
                        End If

                    End If

                    ' scan through devices selected for this function
                    For Each Dr In Dt.Rows
                        ValidEntry = True

                        ConfigStyle = InputConfigStyles.None
                        ' Only these two types get a per-channel auto-destination check; every
                        ' other channel type accepts each row. The Channel column is present
                        ' because their query selects A.Channel.
                        If (CodeType = CodeTypes.AudioCodeTrans) Or
                            (CodeType = CodeTypes.DynamicExpansionInputModule) Then
                            DevSet = Nothing

                            'assume no FeatureSet available to test unless matching found
                            MacNum = CStr(Dr.Item("MacNum"))
                            Channel = CInt(Dr.Item("Channel"))
                            DevType = CInt(Dr.Item("DevType"))
                            SoftVers = Boxes_BuildSoftVers(Dr)

                            ' A device missing from DevSets is checked with a Nothing FeatureSet.
                            If DevSets IsNot Nothing Then
                                If DevSets.ContainsKey(MacNum) Then
                                    DevSet = DevSets(MacNum)
                                End If
                            End If

                            'allow autodest of channel only if requested
                            ValidEntry =
                                DEVINFO(DevType).ChannelHasAutoDest(Channel,
                                                                    DevSet,
                                                                    SoftVers)

                        ElseIf GotSuperVisCode Then
                            DevSet = Nothing

                            'assume no FeatureSet available to test unless matching found
                            MacNum = CStr(Dr.Item("MacNum"))
                            DevType = CInt(Dr.Item("DevType"))
                            InFunc = CInt(Dr.Item("function"))
                            SoftVers = Boxes_BuildSoftVers(Dr)

                            If DevSets IsNot Nothing Then
                                If DevSets.ContainsKey(MacNum) Then
                                    DevSet = DevSets(MacNum)
                                End If
                            End If

                            'get device's input methodology
                            ConfigStyle = DEVINFO(DevType).GetInputConfigStyle(DevSet,
                                                                               SoftVers)

                            'allow autodest of input only if the input's function allows it
                            If ((CodeType = CodeTypes.MonitorTransfer) Or
                                (CodeType = CodeTypes.MonitorCallFwd)) AndAlso
                                Not DeviceInfo.InputFuncAllowsAutoDest(ConfigStyle,
                                                                       InFunc) Then
                                ' MonitorLED rows are not filtered here because the query already
                                ' restricted them to Monitor-function inputs.
                                ValidEntry = False
                            End If
                        End If

                        If ValidEntry Then
                            ' add to list of items that should have their codes cleared
                            Item = New dbCodeItem
                            ' get the invalid code which is common to all types of code fields
                            DialCode = CStr(Dr.Item(FieldName))

                            ' store code category, current code, and invalid base code (will be used
                            ' to build the query to purge that code from the SQL database)
                            Item.CodeType = CodeType
                            ' The column is read by FieldName without the "A." prefix because the
                            ' DataTable column carries no alias.
                            Item.DialCode = DialCode
                            If CodeType = CodeTypes.CallList Then
                                ' store current code (will be used to build purge query conditions
                                ' for device database content that actually uses the name indicated
                                ' for every device this code type applies to).
                                'Handle Codelist Case in this block (CodeList has DialCode, ItemIndex Combined Key)
                                Item.CurrentCode = CStr(Dr.Item("DialCode"))
                            Else
                                ' store current code (will be used to build purge query conditions
                                ' for device database content that actually uses the code indicated
                                ' for every device this code type applies to).
                                Item.CurrentCode = DialCode
                            End If

                            If GotChannelAutoDestCode Then
                                Item.MacNum = CStr(Dr.Item("MacNum"))
                                Item.ItemIndex = CInt(Dr.Item("Channel"))
                                Item.DevType = CInt(Dr.Item("DevType"))
                            End If
                            If GotInputCallFwdCode Then
                                Item.MacNum = CStr(Dr.Item("MacNum"))
                                Item.ItemIndex = CInt(Dr.Item("BaseIndex"))
                                Item.DevType = CInt(Dr.Item("DevType"))
                            End If
                            If GotSuperVisCode Then
                                Item.MacNum = CStr(Dr.Item("MacNum"))
                                Item.ItemIndex = CInt(Dr.Item("InputNum"))
                                Item.DevType = CInt(Dr.Item("DevType"))
                                ' BaseIndex is stored only for module-style inputs; other styles
                                ' leave it at the dbCodeItem default.
                                If (ConfigStyle = InputConfigStyles.Module) Then
                                    Item.BaseIndex = CInt(Dr.Item("BaseIndex"))

                                End If
                            End If
                            If GotCallFwdCode Then
                                Item.MacNum = CStr(Dr.Item("MacNum"))
                                Item.ItemIndex = CInt(Dr.Item("InputNum"))
                                Item.DevType = CInt(Dr.Item("DevType"))
                            End If
                            If GotIOAutoDestCode Then
                                Item.MacNum = CStr(Dr.Item("MacNum"))
                                Item.ItemIndex = CInt(Dr.Item("RelayNum"))
                                Item.DevType = CInt(Dr.Item("DevType"))
                            End If
                            ' IO items carry no ItemIndex, so duplicate rows for one device
                            ' produce duplicate items.
                            If GotIOCode Then
                                Item.MacNum = CStr(Dr.Item("MacNum"))
                                Item.DevType = CInt(Dr.Item("DevType"))
                            End If
                            If GotPhoneBookCode Then
                                Item.MacNum = CStr(Dr.Item("ItemMac"))
                                Item.ItemIndex = CInt(Dr.Item("ItemIndex"))
                                Item.DevType = CInt(Dr.Item("DevType"))
                            End If
                            ' Presets have no DevType column, so DevType is left unset.
                            If GotPresetCode Then
                                Item.MacNum = CStr(Dr.Item("ItemMac"))
                                Item.ItemIndex = CInt(Dr.Item("ItemIndex"))
                            End If
                            If GotProcCode Then
                                Item.MacNum = CStr(Dr.Item("MacNum"))
                                Item.ItemIndex = CInt(Dr.Item("ItemIndex"))
                                Item.DevType = CInt(Dr.Item("DevType"))
                            End If
                            If GotCodeXferCode Then
                                Item.MacNum = CStr(Dr.Item("MacNum"))
                                Item.ItemIndex = CInt(Dr.Item("ItemIndex"))
                                Item.DevType = CInt(Dr.Item("DevType"))
                            End If
                            InvalidCodes.Add(Item)
                        End If
                    Next
                End If
            Finally
                If (Not Dt Is Nothing) Then
                    Dt.Dispose()
                End If
            End Try

            If Not Success Then
                GoTo EarlyExit
            End If

            Return True

EarlyExit:

            Return False

        Catch ex As Exception
            ' Exceptions are traced and reported as False. InvalidCodes keeps any items added
            ' before the failure.
            Trace.WriteLine(ex.ToString)
            Return False

        End Try
    End Function

    Public Function DialCodes_ClearBadLength(ByVal Category As CodeCategories,
                                             ByVal CodeLength As Integer,
                                             ByRef AnyChanged As Boolean) As Boolean
        Dim Success As Boolean
        Try
            Success = False
            AnyChanged = False

            ' Accepts lengths 1 through 11. Anything else returns False without touching the
            ' database and leaves AnyChanged False.
            If (CodeLength <= 0) Or (CodeLength > 11) Then
                Return False ' Success
            End If

            ' A category not listed here leaves Success False.
            Select Case Category
                Case CodeCategories.Device
                    Success = DialCodes_ClearBadLengthChannel(CodeLength,
                                                              AnyChanged)
                Case CodeCategories.AudioGroup
                    Success = DialCodes_ClearBadLengthAudioGroup(CodeLength,
                                                                 AnyChanged)

                Case CodeCategories.ControlGroup
                    Success = DialCodes_ClearBadLengthControlGroup(CodeLength,
                                                                   AnyChanged)
                Case CodeCategories.PhoneBook
                    Success = DialCodes_ClearBadLengthPhoneBook(CodeLength,
                                                                AnyChanged)
                Case CodeCategories.CIDRinging
                    Success = DialCodes_ClearBadLengthCIDRinging(CodeLength,
                                                                 AnyChanged)
                Case CodeCategories.CodeTrans
                    Success =
                        DialCodes_ClearBadLengthCodeTrans(CodeLength,
                                                          AnyChanged)
                Case CodeCategories.AutoDest
                    Success =
                        DialCodes_ClearBadLengthAutoDest(CodeLength,
                                                         AnyChanged)
                Case CodeCategories.CallForward
                    Success =
                        DialCodes_ClearBadLengthCallFwd(CodeLength,
                                                        AnyChanged)
                Case CodeCategories.IOMapping
                    Success = DialCodes_ClearBadLengthIO(CodeLength,
                                                         AnyChanged)
                Case CodeCategories.Supervision
                    Success = DialCodes_ClearBadLengthSupervise(CodeLength,
                                                                AnyChanged)
                Case CodeCategories.Other
                    Success = DialCodes_ClearBadLengthOther(CodeLength,
                                                            AnyChanged)
            End Select

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' Returns whatever Success held when the exception was thrown.
            Return Success

        End Try
    End Function

    ' Assumes a valid code length between 3 and fieldsize limit is provided in 'CodeLength' argument
    Private Function DialCodes_ClearBadLengthAudioGroup(ByVal CodeLength As Integer,
                                                        ByRef AnyChanged As Boolean) As Boolean
        ' Declared outside Try so the Finally block can read them.
        Dim WriteCheck As Boolean
        Dim UseSecure As Boolean
        Try
            Dim i As Integer
            Dim j As Integer
            Dim Qry As String
            Dim Success As Boolean
            Dim TableName As String
            Dim FieldName As String
            Dim DevCondType As DevConditionTypes
            Dim LenString As String
            Dim Sets As List(Of String)
            Dim WriteCheckStr As String
            Dim WriteExecStr As String
            Dim RunPass As Boolean
            Dim OneQry As String
            Success = True
            AnyChanged = False

            ' An out-of-range length skips all work and returns False with AnyChanged left False.
            If (CodeLength <= 0) Or (CodeLength > 11) Then
                Success = False
            Else
                WriteCheck = False
                Sets = New List(Of String)
                LenString = DialCodes_GetLengthString(CodeLength)

                ' Each check statement flags boxes that hold a non-blank value not matching
                ' LenString. It must run before its matching clear or delete, because once the
                ' values are gone the EXISTS subquery finds nothing and the device is never
                ' flagged for update. Boxes already flagged are skipped.
                WriteCheckStr = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) &
                                " WHERE " &
                                BoolCond("UpdateRequired", False) & " AND (EXISTS (SELECT A.MacNum FROM {0} AS A " &
                                "WHERE (A.MacNum=BOXES.MacNum) AND (A.{1} <> '') AND (A.{1} NOT LIKE '" &
                                LenString & "')))"
                ' Device tables keep their rows; only the code field is blanked, and values that
                ' are already blank are left alone.
                WriteExecStr = "UPDATE {0} SET {1}='' WHERE " &
                               "({1} <> '') AND ({1} NOT LIKE '" &
                               LenString & "')"

                ' REMOVE UNUSED GROUPS FROM DEVICE CONTENT
                Qry = String.Format(WriteCheckStr, "HYBRIDINPUTS", "GroupID")
                Sets.Add(Qry)
                Qry = String.Format(WriteExecStr, "HYBRIDINPUTS", "GroupID")
                Sets.Add(Qry)
                Qry = String.Format(WriteCheckStr, "HYBRIDPROPS", "SignGroup")
                Sets.Add(Qry)
                Qry = String.Format(WriteExecStr, "HYBRIDPROPS", "SignGroup")
                Sets.Add(Qry)
                Qry = String.Format(WriteCheckStr, "HYBRIDPROPS", "EmergXferGroup")
                Sets.Add(Qry)
                Qry = String.Format(WriteExecStr, "HYBRIDPROPS", "EmergXferGroup")
                Sets.Add(Qry)
                Qry = String.Format(WriteCheckStr, "STROBE", "StrobeGroup")
                Sets.Add(Qry)
                Qry = String.Format(WriteExecStr, "STROBE", "StrobeGroup")
                Sets.Add(Qry)
                Qry = String.Format(WriteCheckStr, "INPUTS", "StrobeGroup")
                Sets.Add(Qry)
                Qry = String.Format(WriteExecStr, "INPUTS", "StrobeGroup")
                Sets.Add(Qry)
                Qry = String.Format(WriteCheckStr, "THREATLEVELS", "ClearGroup")
                Sets.Add(Qry)
                Qry = String.Format(WriteExecStr, "THREATLEVELS", "ClearGroup")
                Sets.Add(Qry)
                Qry = String.Format(WriteCheckStr, "SIPEXTENSIONS", "NightRingGroup")
                Sets.Add(Qry)
                Qry = String.Format(WriteExecStr, "SIPEXTENSIONS", "NightRingGroup")
                Sets.Add(Qry)

                ' From here on, rows are deleted rather than blanked. These deletes have no
                ' blank-value guard while the flag step still skips blanks, so removing a
                ' blank-coded row flags no box.
                WriteExecStr = "DELETE FROM {0} WHERE " &
                               "({1} NOT LIKE '" & LenString & "')"

                Qry = String.Format(WriteCheckStr, "GROUPDTMF", "GroupID")
                Sets.Add(Qry)
                Qry = String.Format(WriteExecStr, "GROUPDTMF", "GroupID")
                Sets.Add(Qry)

                Qry = String.Format(WriteCheckStr, "NORTELMAPS", "GroupID")
                Sets.Add(Qry)
                Qry = String.Format(WriteExecStr, "NORTELMAPS", "GroupID")
                Sets.Add(Qry)

                Qry = String.Format(WriteCheckStr, "SIPAUDIOGROUPS", "GroupID")
                Sets.Add(Qry)
                Qry = String.Format(WriteExecStr, "SIPAUDIOGROUPS", "GroupID")
                Sets.Add(Qry)

                Qry = String.Format(WriteCheckStr, "GROUPSELECT", "GroupID")
                Sets.Add(Qry)
                Qry = String.Format(WriteExecStr, "GROUPSELECT", "GroupID")
                Sets.Add(Qry)

                Qry = String.Format(WriteCheckStr, "THREATGROUPS", "GroupID")
                Sets.Add(Qry)
                Qry = String.Format(WriteExecStr, "THREATGROUPS", "GroupID")
                Sets.Add(Qry)

                Qry = String.Format(WriteCheckStr, "FLASHGROUPS", "GroupID")
                Sets.Add(Qry)
                Qry = String.Format(WriteExecStr, "FLASHGROUPS", "GroupID")
                Sets.Add(Qry)

                ' Only the flag step runs here for memberships and groups. Their deletes come
                ' later so that the default owner's rows can be excluded.
                Qry = String.Format(WriteCheckStr, "GROUPMEMLIST", "GroupID")
                Sets.Add(Qry)
                Qry = String.Format(WriteCheckStr, "GROUPS", "GroupID")
                Sets.Add(Qry)

                ' ...and remove any members and unused group definitions that remain
                Qry = String.Format("UPDATE BOXES SET UpdateRequired=" & FixBool(True) & " WHERE " &
                                    BoolCond("UpdateRequired", False) &
                                    " AND (ScanState=" & CInt(ScanStates.StateRemoved) & ") AND (EXISTS (SELECT A.ItemMac FROM {0} AS A " &
                                    "WHERE (A.ItemMac=BOXES.MacNum) AND (A.{1} NOT LIKE '" &
                                    LenString & "')))",
                                    "GROUPMEMLIST", "GroupID")
                Sets.Add(Qry)

                ' HOWEVER, DEFAULT GROUPS ARE EXCLUDED FROM BEING DELETED IF THEIR CONTENT IS BEING DELETED
                WriteExecStr = "DELETE FROM {0} WHERE " &
                               "({1} NOT LIKE '" & LenString & "') AND " &
                               "(MacNum <> '00-00-00-00-00-00')"
                Qry = String.Format(WriteExecStr, "GROUPMEMLIST", "GroupID")
                Sets.Add(Qry)
                Qry = String.Format(WriteExecStr, "GROUPS", "GroupID")
                Sets.Add(Qry)

                If Success Then
                    ' organized content cleanup to occur first before device content
                    If Not PerformMultiCommands(Sets, WriteCheck) Then
                        Success = False
                    End If
                    If WriteCheck Then
                        AnyChanged = True
                    End If
                End If

                ' Group 999 is removed unless its length is valid (default group devices are flagged for update);
                ' then the remaining invalid length entries are removed.
                If Success Then
                    ' Two passes over memberships and groups. Pass 1 deletes rows coded '999' only
                    ' when 999 has become the wrong length: CodeLength 4 runs it, while CodeLength
                    ' 3 skips it. It then flags the default-group devices. Pass 2 deletes every
                    ' remaining bad-length row, including the default owner's rows spared earlier,
                    ' and flags devices by condition.
                    For i = 1 To 2
                        If (i = 1) Then
                            RunPass = Not (CodeLength = "999".Length)
                            WriteExecStr = "DELETE FROM {0} WHERE ({1}='999')"
                        Else
                            RunPass = True
                            WriteExecStr = "DELETE FROM {0} WHERE ({1} NOT LIKE '" &
                                           LenString & "')"
                        End If
                        If RunPass Then
                            For j = 1 To 2
                                If j = 1 Then
                                    TableName = "GROUPMEMLIST"
                                    FieldName = "GroupID"
                                    DevCondType = DevConditionTypes.GroupMemList
                                Else
                                    TableName = "GROUPS"
                                    FieldName = "GroupID"
                                    DevCondType = DevConditionTypes.GroupCache
                                End If

                                ' Sets is reused, so it is cleared and each delete runs as its own
                                ' batch. That lets WriteCheck tell which table changed and choose
                                ' the matching flag call.
                                If Success Then
                                    Sets.Clear()

                                    WriteCheck = False
                                    OneQry = String.Format(WriteExecStr,
                                                           TableName, FieldName)
                                    Sets.Add(OneQry)

                                    If Not PerformMultiCommands(Sets, WriteCheck) Then
                                        Success = False
                                    End If
                                    If WriteCheck Then
                                        AnyChanged = True

                                        'prompt download, (because even if a Box isn't receiving the update,
                                        'the Box still needs to persist any profile changes)
                                        If Success Then
                                            ' Pass 1 flags only devices of the default group; pass
                                            ' 2 flags devices by the membership or group condition
                                            ' of the current table.
                                            If (i = 1) Then
                                                If Not Boxes_SetUpdateRequiredForDefaultGroup(DevCondType) Then
                                                    Success = False
                                                End If
                                            Else
                                                If Not _
                                                    Boxes_SetUpdateRequiredForDevCondition(DevCondType) Then
                                                    Success = False
                                                End If
                                            End If
                                        End If
                                    End If

                                End If
                            Next
                        End If
                    Next
                End If

                'remove the rest of the invalid length codes from organized database groups
                WriteExecStr = "DELETE FROM {0} WHERE ({1} NOT LIKE '" &
                               LenString & "')"

                If Success Then
                    Sets.Clear()

                    WriteCheck = False
                    Qry = String.Format(WriteExecStr, "SECUREGROUPMAPS", "GroupID")
                    Sets.Add(Qry)
                    Qry = String.Format(WriteExecStr, "SECUREGROUPS", "GroupID")
                    Sets.Add(Qry)

                    If Not PerformMultiCommands(Sets, WriteCheck) Then
                        Success = False
                    End If
                    If WriteCheck Then
                        AnyChanged = True
                        If Success Then
                            'If there are secure devices...
                            If Not SecureSystem_GetUseSecurity(UseSecure) Then
                                Success = False
                            Else
                                If (UseSecure) Then
                                    If Not _
                                        SecureBoxes_SetSecureStamp(DevConditionTypes.SecureDest) Then
                                        Success = False
                                    Else
                                        If Not Boxes_SetUpdateRequiredForSecureStamp() Then
                                            Success = False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' On the normal path this only repeats what the steps already set. After an exception
            ' it still reports a change from the last batch, so False can come back with
            ' AnyChanged True.
            If (WriteCheck) Then
                AnyChanged = True
            End If

        End Try
    End Function

#End Region

End Class
