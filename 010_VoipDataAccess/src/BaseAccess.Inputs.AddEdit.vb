' Reads and writes per-device input channel and input records, keyed by MacNum plus BaseIndex (and
' InputNum for INPUTS), using the AccessHost helpers for queries, commands and adapter updates.
' Every public method catches its own exceptions, writes them to Trace and reports failure as a
' False return rather than throwing. Single-row reads and edits build SQL text from values passed
' through FixString and FixBool. Inputs_Add instead uses a positional parameterized INSERT whose
' parameters follow its column list in order. Inputs_GetRowValues and Inputs_SetRowValues map
' between DataRow columns and dbInput fields, and Inputs_AddEdit uses the latter to insert or
' update one row, while Inputs_ConvertToHunt moves validate entries out of INPUTS into hunt group
' records.
Imports System.Data.Common
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Input Channels Table Functions"


    ''' <summary>
    ''' Looks up the INPUTCHANNELS row for MacNum and BaseIndex. Rec is replaced with a new object
    ''' only when a row exists; if none is found, Rec keeps whatever the caller passed and the
    ''' result is False. True also requires InputChannels_GetRowValues to succeed on that row.
    ''' </summary>
    Public Function InputChannels_GetItem(ByRef Rec As DataItems.dbInputChannel, ByVal MacNum As String, ByVal BaseIndex As Integer) As Boolean
        Dim strQuery As String
        Dim dbRow As DataRow
        Dim RetVal As Boolean = False

        Try
            'Build the INPUTCHANNELS SQL statement and get the record that we want to retrieve.
            strQuery = "SELECT * FROM INPUTCHANNELS WHERE (MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "') AND (BaseIndex=" & BaseIndex & ")"
            Using dbTable As DataTable = FillDataTable("INPUTCHANNELS", strQuery)
                With dbTable
                    If .Rows.Count > 0 Then
                        ' If more than one row matches, only the first one returned is used.
                        dbRow = .Rows(0)
                        Rec = New DataItems.dbInputChannel
                        If InputChannels_GetRowValues(dbRow, Rec) = True Then RetVal = True
                    End If
                End With
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        ' RetVal stays False on no match, on a failed row copy, and on any traced exception.
        Return RetVal
    End Function


    ''' <summary>
    ''' Builds a Flags array of length NumInputChannels where Flags(i) is True when an INPUTCHANNELS
    ''' row with BaseIndex i exists for MacNum. Example: NumInputChannels=4 and rows with BaseIndex
    ''' 0, 2 and 7 give {True, False, True, False}, with 7 ignored as out of range. Flags is set to
    ''' Nothing first, so a zero or negative count leaves it Nothing and returns False.
    ''' </summary>
    Public Function InputChannels_GetLoadedFlags(ByVal MacNum As String, ByVal NumInputChannels As Integer, ByRef Flags() As Boolean) As Boolean
        Dim Query As String
        Dim Indx As Integer
        Dim RetVal As Boolean

        Try
            RetVal = True
            Flags = Nothing
            If NumInputChannels <= 0 Then
                RetVal = False
            Else
                ' ReDim leaves every element False, so indexes with no matching row stay False.
                ReDim Flags(0 To NumInputChannels - 1)
                Query = "SELECT BaseIndex FROM INPUTCHANNELS WHERE (MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "') ORDER BY BaseIndex"
                Using dbTable As DataTable = FillDataTable("INPUTCHANNELS", Query)
                    With dbTable
                        If .Rows.Count > 0 Then
                            For Each dbRow As DataRow In .Rows
                                Indx = CInt(dbRow("BaseIndex"))
                                ' Out-of-range BaseIndex values are skipped instead of raising an
                                ' index error.
                                If (Indx >= 0) And (Indx < NumInputChannels) Then Flags(Indx) = True
                            Next
                        End If
                    End With
                End Using
            End If

        Catch ex As Exception
            ' An exception part-way through can leave Flags partly filled, so callers should go by
            ' the False result.
            RetVal = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Clears supervision settings in INPUTCHANNELS that the device type, feature set and version
    ''' do not support. It queues up to two UPDATE statements and runs them together through
    ''' PerformMultiCommands. Device types with serial cards are skipped entirely, so for them the
    ''' list stays empty. RecsChanged starts False and is handed to PerformMultiCommands along with
    ''' the list.
    ''' </summary>
    Public Function InputChannels_ResetSupervision(ByVal MacNum As String, ByVal DevType As Integer, ByVal FeatSet As VoipDeviceInfo.FeatureSet, ByVal VersObj As Version, ByRef RecsChanged As Boolean) As Boolean
        Dim RetVal As Boolean
        Dim DoUpdate As Boolean
        Dim fxMacNum As String
        Dim Query As String
        Dim QueryList As List(Of String)

        Try
            RetVal = True
            RecsChanged = False
            ' The escaped MacNum is computed once and reused in both statements.
            fxMacNum = DataSupport.MiscSupport.FixString(MacNum)
            QueryList = New List(Of String)

            'For most devices, if any input channel settings exist that are not supported for the current settings
            'then reset the input channel settings for the device to their defaults.
            '  *** NOTE: This ignores devices that have Serial Card since they should retain the supervision settings
            '      (both GPIO and RS232)
            If DEVINFO(DevType).HasSerialCards = False Then
                'Reset fields that the input channel doesn't support (only GPIO supports supervision).
                If DEVINFO(DevType).HasInputChannelSupervision(FeatSet, VersObj) = False Then
                    ' The WHERE clause limits the update to rows still flagged as supervised, so
                    ' rows already reset are not matched again.
                    Query = "UPDATE INPUTCHANNELS SET Supervised=" & DataSupport.MiscSupport.FixBool(False) & " WHERE (MacNum='" & fxMacNum & "') AND " & DataSupport.MiscSupport.BoolCond("Supervised", True)
                    QueryList.Add(Query)
                    ' DoUpdate forces the next block as well. When supervision itself is
                    ' unsupported, the message, interval and dial code are cleared even if
                    ' InputSuper_Main reports its feature as present.
                    DoUpdate = True
                End If

                'Reset fields that the input channel doesn't support
                If (DoUpdate = True) Or (DEVINFO(DevType).InputSuper_Main.HasFeature(FeatSet, VersObj) = False) Then
                    ' Only rows with at least one non-default supervision field are matched; rows
                    ' already at '', 0 and '' are left alone.
                    Query = "UPDATE INPUTCHANNELS SET SupLogMsg='', SupRptInterval=0, SupExtDialCode='' WHERE (MacNum='" & fxMacNum & "') AND ((SupLogMsg <> '') OR (SupRptInterval <> 0) OR (SupExtDialCode <> ''))"
                    QueryList.Add(Query)
                End If
            End If

            ' This runs even when QueryList is empty, for serial-card devices or when every
            ' feature is supported.
            If (PerformMultiCommands(QueryList, RecsChanged) = False) Then RetVal = False

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Sets InputConfig for one channel row. The result is True when at least one row was affected.
    ''' RetVal relies on the Boolean default of False, so zero affected rows or a traced exception
    ''' gives False.
    ''' </summary>
    Public Function InputChannels_SetInputConfig(ByVal MacNum As String, ByVal BaseIndex As Integer, ByVal InputConfig As Integer) As Boolean
        Dim Query As String
        Dim RetVal As Boolean

        Try
            Query = "UPDATE INPUTCHANNELS SET InputConfig=" & InputConfig & " WHERE (MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "') AND (BaseIndex=" & BaseIndex & ")"
            If (PerformCommand(Query) > 0) Then RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Follows the same pattern as InputChannels_SetInputConfig for the Supervised flag, with the
    ''' Boolean formatted for the SQL text by FixBool.
    ''' </summary>
    Public Function InputChannels_SetSupervised(ByVal MacNum As String, ByVal BaseIndex As Integer, ByVal Supervised As Boolean) As Boolean
        Dim Query As String
        Dim RetVal As Boolean

        Try
            Query = "UPDATE INPUTCHANNELS SET Supervised=" & DataSupport.MiscSupport.FixBool(Supervised) & " WHERE (MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "') AND (BaseIndex=" & BaseIndex & ")"
            If (PerformCommand(Query) > 0) Then RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Writes all three supervision fields for one channel in a single UPDATE.
    ''' </summary>
    Public Function InputChannels_UpdateSupervision(ByVal MacNum As String, ByVal BaseIndex As Integer, ByVal ExtDialCode As String, ByVal LogMsg As String, ByVal RptInterval As Integer) As Boolean
        Dim Query As String
        Dim RetVal As Boolean

        Try
            RetVal = False
            Query = "UPDATE INPUTCHANNELS SET SupExtDialCode='" & DataSupport.MiscSupport.FixString(ExtDialCode) & "', SupLogMsg='" & DataSupport.MiscSupport.FixString(LogMsg) & "', SupRptInterval=" & RptInterval & " WHERE (MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "') AND (BaseIndex=" & BaseIndex & ")"
            ' Unlike the two setters above, this one requires exactly one affected row, so zero
            ' matches, or several rows sharing MacNum and BaseIndex, both return False.
            If (PerformCommand(Query) = 1) Then RetVal = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

#End Region

    ''' <summary>
    ''' Copies each INPUTS column into the matching dbInput field. The column names used here, in
    ''' Inputs_SetRowValues and in the Inputs_Add column list must stay in step. A DBNull in any
    ''' column makes its CStr/CInt/CBool conversion throw; the exception is traced and False is
    ''' returned, with the fields before it already assigned.
    ''' </summary>
    Private Function Inputs_GetRowValues(ByRef dbRow As DataRow, ByRef InputRec As DataItems.dbInput) As Boolean
        Dim RetVal As Boolean = False

        Try
            If (dbRow IsNot Nothing) And (InputRec IsNot Nothing) Then
                InputRec.MacNum = CStr(dbRow("MacNum"))
                InputRec.BaseIndex = CInt(dbRow("BaseIndex"))
                InputRec.InputNum = CInt(dbRow("InputNum"))
                ' The lowercase columns channel, type and function map to Channel, InputType and
                ' InputFunction.
                InputRec.Channel = CInt(dbRow("channel"))
                InputRec.InputType = CInt(dbRow("type"))
                InputRec.InputFunction = CInt(dbRow("function"))
                InputRec.DestCode = CStr(dbRow("DestCode"))
                InputRec.SyslogMsg = CStr(dbRow("SyslogMsg"))
                InputRec.ValAuto = CStr(dbRow("ValAuto"))
                InputRec.ValSec = CStr(dbRow("ValSec"))
                InputRec.SIPAuto = CStr(dbRow("SIPAuto"))
                InputRec.SIPSec = CStr(dbRow("SIPSec"))
                InputRec.Led = CInt(dbRow("Led"))
                InputRec.ToolFlag = CInt(dbRow("ToolFlag"))
                InputRec.AccessLevel = CInt(dbRow("AccessLevel"))
                InputRec.Supervised = CBool(dbRow("Supervised"))
                InputRec.AutoLink = CBool(dbRow("AutoLink"))
                InputRec.AccessNight = CInt(dbRow("AccessNight"))
                InputRec.AutoAnswer = CBool(dbRow("AutoAnswer"))
                InputRec.VoiceAnnounce = CBool(dbRow("VoiceAnnounce"))
                InputRec.LockMsg = CStr(dbRow("LockMsg"))
                InputRec.StrobeGroup = CStr(dbRow("StrobeGroup"))
                InputRec.StrobeDuration = CInt(dbRow("StrobeDuration"))
                InputRec.AllowCancel = CBool(dbRow("AllowCancel"))
                InputRec.SIPFwdRequest = CStr(dbRow("SIPFwdRequest"))
                InputRec.ValidityDelay = CInt(dbRow("ValidityDelay"))
                InputRec.IgnoreBoot = CBool(dbRow("IgnoreBoot"))
                InputRec.DNDPriority = CInt(dbRow("DNDPriority"))
                InputRec.DNDDuration = CInt(dbRow("DNDDuration"))
                InputRec.DNDNotify = CInt(dbRow("DNDNotify"))
                InputRec.SMAddress = CStr(dbRow("SMAddress"))
                InputRec.SMToken = CStr(dbRow("SMToken"))
                InputRec.SMPlaylist = CStr(dbRow("SMPlaylist"))
                InputRec.SMProtocol = CInt(dbRow("SMProtocol"))
                InputRec.SMValidate = CBool(dbRow("SMValidate"))
                RetVal = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Does the reverse of Inputs_GetRowValues, writing every dbInput field into the row, including
    ''' the key columns MacNum, BaseIndex and InputNum. Inputs_AddEdit uses it both for a new
    ''' detached row and for an existing row before the adapter update.
    ''' </summary>
    Private Function Inputs_SetRowValues(ByRef dbRow As DataRow, ByRef InputRec As DataItems.dbInput) As Boolean
        Dim RetVal As Boolean = False

        Try
            If (dbRow IsNot Nothing) And (InputRec IsNot Nothing) Then
                dbRow("MacNum") = InputRec.MacNum
                dbRow("BaseIndex") = InputRec.BaseIndex
                dbRow("InputNum") = InputRec.InputNum
                dbRow("channel") = InputRec.Channel
                dbRow("type") = InputRec.InputType
                dbRow("function") = InputRec.InputFunction
                dbRow("DestCode") = InputRec.DestCode
                dbRow("SyslogMsg") = InputRec.SyslogMsg
                dbRow("ValAuto") = InputRec.ValAuto
                dbRow("ValSec") = InputRec.ValSec
                dbRow("SIPAuto") = InputRec.SIPAuto
                dbRow("SIPSec") = InputRec.SIPSec
                dbRow("Led") = InputRec.Led
                dbRow("ToolFlag") = InputRec.ToolFlag
                dbRow("AccessLevel") = InputRec.AccessLevel
                dbRow("Supervised") = InputRec.Supervised
                dbRow("AutoLink") = InputRec.AutoLink
                dbRow("AccessNight") = InputRec.AccessNight
                dbRow("AutoAnswer") = InputRec.AutoAnswer
                dbRow("VoiceAnnounce") = InputRec.VoiceAnnounce
                dbRow("LockMsg") = InputRec.LockMsg
                dbRow("StrobeGroup") = InputRec.StrobeGroup
                dbRow("StrobeDuration") = InputRec.StrobeDuration
                dbRow("AllowCancel") = InputRec.AllowCancel
                dbRow("SIPFwdRequest") = InputRec.SIPFwdRequest
                dbRow("ValidityDelay") = InputRec.ValidityDelay
                dbRow("IgnoreBoot") = InputRec.IgnoreBoot
                dbRow("DNDPriority") = InputRec.DNDPriority
                dbRow("DNDDuration") = InputRec.DNDDuration
                dbRow("DNDNotify") = InputRec.DNDNotify
                dbRow("SMAddress") = InputRec.SMAddress
                dbRow("SMToken") = InputRec.SMToken
                dbRow("SMPlaylist") = InputRec.SMPlaylist
                dbRow("SMProtocol") = InputRec.SMProtocol
                dbRow("SMValidate") = InputRec.SMValidate
                RetVal = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function


    ''' <summary>
    ''' Wraps a single record in a list and delegates to the list overload. A Nothing record returns
    ''' False without touching the database.
    ''' </summary>
    Public Function Inputs_Add(ByVal InputRec As DataItems.dbInput) As Boolean
        Dim RetVal As Boolean

        Try
            If (InputRec IsNot Nothing) Then
                Dim InputRecs As New List(Of DataItems.dbInput)
                InputRecs.Add(InputRec)
                RetVal = Inputs_Add(InputRecs)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Inserts each record with one reused command, adding 35 parameters per record. The
    ''' placeholders are positional (?), so the order of the Parameters.Add calls, not the @ names,
    ''' pairs each value with its column. Keep it identical to the column list.
    ''' </summary>
    Public Function Inputs_Add(ByVal InputRecs As List(Of DataItems.dbInput)) As Boolean
        Dim RetVal As Boolean
        Dim Query As String
        Dim Dbl As Boolean = True

        Try
            'There is content - try add them.
            'IMPORTANT: The SQL column names must line up with the field values.
            If ((InputRecs IsNot Nothing) AndAlso (InputRecs.Count > 0)) Then
                Query = "INSERT INTO INPUTS ([MacNum], [BaseIndex], [InputNum], [channel], [type], [function], [DestCode], [SyslogMsg], [ValAuto], [ValSec], [SIPAuto], [SIPSec], [Led], [ToolFlag], [AccessLevel], [Supervised], [AutoLink], [AccessNight], [AutoAnswer], [VoiceAnnounce], [LockMsg], [StrobeGroup], [StrobeDuration], [AllowCancel], [SIPFwdRequest], [ValidityDelay], [IgnoreBoot], [DNDPriority], [DNDDuration], [DNDNotify], [SMAddress], [SMToken], [SMPlaylist], [SMProtocol], [SMValidate]) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                Using dbCmd As DbCommand = GetDbCommand(Query)
                    For Each InputRec As DataItems.dbInput In InputRecs
                        ' Clearing is required because the command is reused; without it each
                        ' record would append another full set of parameters after the previous
                        ' one.
                        dbCmd.Parameters.Clear()
                        dbCmd.Parameters.Add(GetDbParameter("@MacNum", InputRec.MacNum))
                        dbCmd.Parameters.Add(GetDbParameter("@BaseIndex", InputRec.BaseIndex))
                        dbCmd.Parameters.Add(GetDbParameter("@InputNum", InputRec.InputNum))
                        dbCmd.Parameters.Add(GetDbParameter("@Channel", InputRec.Channel))
                        dbCmd.Parameters.Add(GetDbParameter("@InputType", InputRec.InputType))
                        dbCmd.Parameters.Add(GetDbParameter("@InputFunction", InputRec.InputFunction))
                        dbCmd.Parameters.Add(GetDbParameter("@DestCode", InputRec.DestCode))
                        dbCmd.Parameters.Add(GetDbParameter("@SyslogMsg", InputRec.SyslogMsg))
                        dbCmd.Parameters.Add(GetDbParameter("@ValAuto", InputRec.ValAuto))
                        dbCmd.Parameters.Add(GetDbParameter("@ValSec", InputRec.ValSec))
                        dbCmd.Parameters.Add(GetDbParameter("@SIPAuto", InputRec.SIPAuto))
                        dbCmd.Parameters.Add(GetDbParameter("@SIPSec", InputRec.SIPSec))
                        dbCmd.Parameters.Add(GetDbParameter("@Led", InputRec.Led))
                        dbCmd.Parameters.Add(GetDbParameter("@ToolFlag", InputRec.ToolFlag))
                        dbCmd.Parameters.Add(GetDbParameter("@AccessLevel", InputRec.AccessLevel))
                        dbCmd.Parameters.Add(GetDbParameter("@Supervised", InputRec.Supervised))
                        dbCmd.Parameters.Add(GetDbParameter("@AutoLink", InputRec.AutoLink))
                        dbCmd.Parameters.Add(GetDbParameter("@AccessNight", InputRec.AccessNight))
                        dbCmd.Parameters.Add(GetDbParameter("@AutoAnswer", InputRec.AutoAnswer))
                        dbCmd.Parameters.Add(GetDbParameter("@VoiceAnnounce", InputRec.VoiceAnnounce))
                        dbCmd.Parameters.Add(GetDbParameter("@LockMsg", InputRec.LockMsg))
                        dbCmd.Parameters.Add(GetDbParameter("@StrobeGroup", InputRec.StrobeGroup))
                        dbCmd.Parameters.Add(GetDbParameter("@StrobeDuration", InputRec.StrobeDuration))
                        dbCmd.Parameters.Add(GetDbParameter("@AllowCancel", InputRec.AllowCancel))
                        dbCmd.Parameters.Add(GetDbParameter("@SIPFwdRequest", InputRec.SIPFwdRequest))
                        dbCmd.Parameters.Add(GetDbParameter("@ValidityDelay", InputRec.ValidityDelay))
                        dbCmd.Parameters.Add(GetDbParameter("@IgnoreBoot", InputRec.IgnoreBoot))
                        dbCmd.Parameters.Add(GetDbParameter("@DNDPriority", InputRec.DNDPriority))
                        dbCmd.Parameters.Add(GetDbParameter("@DNDDuration", InputRec.DNDDuration))
                        dbCmd.Parameters.Add(GetDbParameter("@DNDNotify", InputRec.DNDNotify))
                        dbCmd.Parameters.Add(GetDbParameter("@SMAddress", InputRec.SMAddress))
                        dbCmd.Parameters.Add(GetDbParameter("@SMToken", InputRec.SMToken))
                        dbCmd.Parameters.Add(GetDbParameter("@SMPlaylist", InputRec.SMPlaylist))
                        dbCmd.Parameters.Add(GetDbParameter("@SMProtocol", InputRec.SMProtocol))
                        dbCmd.Parameters.Add(GetDbParameter("@SMValidate", InputRec.SMValidate))
                        ' Any insert that does not affect exactly one row makes the overall result
                        ' False, but the loop carries on with the remaining records.
                        If (PerformCommand(dbCmd) <> 1) Then Dbl = False
                    Next
                End Using
            End If
            ' Dbl starts True, so a Nothing or empty list, or a run with no failed insert, returns
            ' True. An exception stops the loop and returns False, and inserts completed before it
            ' are not undone here.
            RetVal = Dbl

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Inserts or updates one INPUTS row keyed by MacNum, BaseIndex and InputNum. It loads the
    ''' matching row with its schema, overwrites all fields through Inputs_SetRowValues, then has a
    ''' command builder generate the INSERT or UPDATE that PerformUpdate runs. An empty or Nothing
    ''' MacNum returns False without querying. A Nothing InputRec raises an exception that is traced
    ''' and gives False.
    ''' </summary>
    Public Function Inputs_AddEdit(ByVal InputRec As DataItems.dbInput) As Boolean
        Dim RetVal As Boolean
        Dim Sql As String
        Dim AddFlg As Boolean
        Dim dbRow As DataRow

        Try
            RetVal = True
            If Len(InputRec.MacNum) = 0 Then
                RetVal = False
            Else
                'IMPORTANT: The SQL column names must line up with the field values.
                'get all of the fields for the input record
                Sql = "SELECT * FROM INPUTS WHERE (MacNum='" & DataSupport.MiscSupport.FixString(InputRec.MacNum) & "') AND (BaseIndex=" & InputRec.BaseIndex & ") AND (InputNum=" & InputRec.InputNum & ")"
                Using dbTable As New DataTable("INPUTS")
                    Using dbDA As DbDataAdapter = GetDbDataAdapter(Sql)
                        ' The command builder needs the key information loaded by FillSchema to
                        ' generate the UPDATE's WHERE clause.
                        dbDA.FillSchema(dbTable, SchemaType.Source)
                        dbDA.Fill(dbTable)
                        If dbTable.Rows.Count = 0 Then
                            'The record wasn't found - it needs to be created.
                            AddFlg = True
                            ' NewRow creates a detached row. It is added to the table only after
                            ' its values are set, so a failed copy leaves the table untouched.
                            dbRow = dbTable.NewRow
                        Else
                            dbRow = dbTable.Rows(0)
                        End If
                        If Inputs_SetRowValues(dbRow, InputRec) = False Then
                            RetVal = False
                        Else
                            Using dbCB As DbCommandBuilder = GetDbCommandBuilder(dbDA)
                                If AddFlg Then
                                    'the record is being created (add to table)
                                    dbTable.Rows.Add(dbRow)
                                    ' Only the command for this row's state is assigned: an Added
                                    ' row is sent as an INSERT, a Modified row as an UPDATE.
                                    dbDA.InsertCommand = dbCB.GetInsertCommand
                                Else
                                    'the record is being updated
                                    dbDA.UpdateCommand = dbCB.GetUpdateCommand
                                End If
                                ' From here on, success is judged only by the absence of an
                                ' exception; the value PerformUpdate returns does not change
                                ' RetVal.
                                PerformUpdate(dbDA, dbTable)
                            End Using
                        End If
                    End Using
                End Using
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns True when at least one INPUTS row for MacNum has the given Channel and function
    ''' value, and False otherwise or on a traced exception.
    ''' </summary>
    Public Function Inputs_AnyForFunction(ByVal MacNum As String, ByVal Channel As Integer, ByVal InputFunction As Integer) As Boolean
        Dim RetVal As Boolean
        Dim Query As String

        Try
            RetVal = False
            ' function is bracketed as in the INSERT column list, since FUNCTION is a SQL keyword.
            Query = "SELECT COUNT(*) FROM INPUTS WHERE (MacNum='" & DataSupport.MiscSupport.FixString(MacNum) & "') AND (Channel=" & Channel & ") AND ([function]=" & InputFunction & ")"
            If ExecuteIntQuery(Query) > 0 Then RetVal = True
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

#Region "Input Related Upgrades"

    'This function converts the validate action from being in the input to being in the hunt group. If any validate actions exist in the inputs
    '  for G2-I/O boxes, they are removed and corresponding hunt group validation entries are added to replicate them.
    Public Function Inputs_ConvertToHunt() As Boolean
        ' Rows are loaded through an adapter so that blanking their validate fields can be written
        ' back in one update, after which the collected hunt records are added as a batch.
        Dim RetVal As Boolean
        Dim HuntRec As DataItems.dbHuntGroup
        Dim HuntRecs As List(Of DataItems.dbHuntGroup)
        Dim Query As String
        Dim CurMacNum As String
        Dim CurInpNum As Integer
        Dim HuntOrder As Integer
        Dim ListNum As Integer
        Dim Sip As String
        Dim CurNum As String
        Dim DevConds As String

        Try
            RetVal = True

            'Get conditions to identify devices relevent to this upgrade
            DevConds = DevConds_Build(New DevConditionParams("B", DevConditionTypes.UseHuntGroups))
            ' DevConds_Build is given alias B, the BOXES side of the join below. An empty fragment
            ' means no device condition was built, and the method returns False without changing
            ' any data.
            If (DevConds.Length = 0) Then
                RetVal = False
            Else
                'get all inputs in G2-I/O boxes (by record set)
                HuntRecs = New List(Of DataItems.dbHuntGroup)
                ' Only inputs with a non-empty ValAuto or ValSec are loaded, ordered by device,
                ' base and input number, so hunt records are produced in a stable sequence.
                Query = "SELECT A.MacNum, A.BaseIndex, A.InputNum, A.ValAuto, A.ValSec FROM INPUTS AS A INNER JOIN BOXES AS B ON A.MacNum=B.MacNum WHERE " & DevConds & " AND ((A.ValAuto <> '') OR (A.ValSec <> '')) ORDER BY A.MacNum, A.BaseIndex, A.InputNum"
                Using dbTable As New DataTable("INPUTS")
                    Using dbDA As DbDataAdapter = GetDbDataAdapter(Query)
                        ' As in Inputs_AddEdit, the schema supplies the key information the
                        ' command builder needs for the UPDATE. Only the five selected columns
                        ' take part in it.
                        dbDA.FillSchema(dbTable, SchemaType.Source)
                        dbDA.Fill(dbTable)
                        For Each dbRow As DataRow In dbTable.Rows
                            'get the current key info
                            HuntOrder = 0  '*** resets numbering for new key ***
                            CurMacNum = CStr(dbRow("MacNum"))
                            CurInpNum = CInt(dbRow("InputNum"))
                            Sip = CStr(dbRow("ValAuto"))
                            CurNum = CStr(dbRow("ValSec"))
                            ' A ValSec equal to ValAuto, ignoring case, is dropped so the same
                            ' dial code is not added twice. Example: ValAuto "abc" and ValSec
                            ' "ABC" yield one dial code at HuntOrder 0.
                            If StrComp(Sip, CurNum, CompareMethod.Text) = 0 Then CurNum = ""

                            ' delete both the ValAuto and ValSec entries from the record
                            ' *** NOTE: THIS ENTRY IS ACTUALLY VALIDATION ***
                            dbRow("ValAuto") = ""
                            ' Blanking the two fields marks the row Modified, which is what makes
                            ' the adapter update at the end write it back.
                            dbRow("ValSec") = ""

                            ' translate both the ValAuto (ListNum=1) and ValSec entries (ListNum=2)...
                            For ListNum = 1 To 2
                                'get a single validate access
                                If (ListNum = 1) Then Sip = Sip Else Sip = CurNum
                                ' Empty or whitespace-only values produce no records and do not
                                ' advance HuntOrder.
                                If (String.IsNullOrWhiteSpace(Sip) = False) Then
                                    HuntRec = New DataItems.dbHuntGroup
                                    HuntRec.MacNum = CurMacNum
                                    HuntRec.ItemIndex = CurInpNum
                                    HuntRec.ItemMode = 1
                                    HuntRec.DialCode = Sip
                                    HuntRec.HuntOrder = HuntOrder
                                    HuntRecs.Add(HuntRec)
                                    ' The clone is given ItemMode 2 and added as the second record
                                    ' for this dial code. Example: ValAuto "A" and ValSec "B" give
                                    ' four records: mode 1 and mode 2 at order 0, then mode 1 and
                                    ' mode 2 at order 1.
                                    HuntRec = HuntRec.Clone
                                    HuntRec.ItemMode = 2
                                    HuntRecs.Add(HuntRec)
                                    HuntOrder += 1
                                End If
                            Next
                        Next
                        'remove the validate entries from the INPUTS table
                        Using dbCB As DbCommandBuilder = GetDbCommandBuilder(dbDA)
                            dbDA.UpdateCommand = dbCB.GetUpdateCommand
                            ' INPUTS rows are written back before the hunt records are added. If
                            ' HuntGroups_Add then fails, the inputs are already cleared and the
                            ' result is False.
                            PerformUpdate(dbDA, dbTable)
                        End Using
                        'add the new hunt group records
                        If HuntRecs.Count > 0 Then
                            ' The whole batch of hunt records is passed in one call, and only its
                            ' overall success is checked.
                            If HuntGroups_Add(HuntRecs) = False Then RetVal = False
                        End If
                    End Using
                End Using
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function


#End Region

End Class
