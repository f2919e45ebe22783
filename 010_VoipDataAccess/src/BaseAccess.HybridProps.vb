' Reads and updates the HYBRIDPROPS table, which holds one row per device keyed by MacNum, and the
' ICDATA table, which holds a CfgData string per device. Most methods build a SQL string with
' FixString/FixBool and pass it to PerformCommand, FillDataTable or ExecuteIntQuery. Plain setters
' return True only when at least one row was affected. Setters with a RecsChanged flag return
' success separately from whether a row really changed. Every method catches its own exceptions,
' writes them to Trace and returns False or an empty value instead of throwing. Access-code
' methods check conflicts against BOXES and push a code change into RELAYS848 follow settings.
Imports System.Data.Common
Imports VoipDeviceInfo
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports Nortavio.Common

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "HYBRIDPROPS Table Functions"
    Public Function HybridProps_DisableAutoNumber(ByVal MacNum As String) As Boolean
        Dim RetVal As Boolean = False
        Dim CmdText As String

        Try
            ' Turns auto-numbering off and clears AllowCodeConflicts in one statement. If no
            ' HYBRIDPROPS row exists for MacNum, nothing is updated and the method returns False.
            CmdText = "UPDATE HYBRIDPROPS SET AutoNumType=" & CInt(DeviceEnums.AutoNumTypes.Disabled) & ", AllowCodeConflicts=" & FixBool(False) & " WHERE MacNum='" & FixString(MacNum) & "'"
            If PerformCommand(CmdText) > 0 Then RetVal = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Fills Conflicts with every HYBRIDPROPS access code that clashes with CodeItem. It returns
    ''' True when the query ran, even if nothing clashed, so callers must check Conflicts.Count. On
    ''' an exception it returns False and Conflicts may be empty.
    ''' </summary>
    Private Function HybridProps_GetCodeConflicts(ByRef Conflicts As List(Of dbCodeItem), ByVal CodeItem As dbCodeItem) As Boolean
        Dim RetVal As Boolean = False
        Dim CmdText, AccessCode As String
        Dim CodeRow As DataRow
        Dim CodeRec As dbCodeItem

        Try
            ' A fresh list is assigned before any query, so a caller's previous list contents are
            ' never mixed into the result.
            Conflicts = New List(Of dbCodeItem)
            Conflicts.Clear()
            ' The inner join with BOXES supplies DevType. A HYBRIDPROPS row with no matching BOXES
            ' row is never reported as a conflict.
            CmdText = "SELECT A.MacNum, A.AccessDialCode, B.DevType FROM HYBRIDPROPS AS A INNER JOIN BOXES AS B ON A.MacNum=B.MacNum WHERE "
            Select Case CodeItem.CodeType
                Case DeviceEnums.CodeTypes.VirtRelayCode
                    ' For a virtual relay code, an access code clashes if it starts with the dial
                    ' code, plus whatever DialCodes_GetCodeCondition adds. Example: dial code "12"
                    ' matches stored access codes "12" and "125".
                    CmdText &= "((A.AccessDialCode LIKE '" & FixString(CodeItem.DialCode) & "%') OR " &
                        DialCodes_GetCodeCondition("A.AccessDialCode", CodeItem.DialCode) & ")"
                Case DeviceEnums.CodeTypes.SystemAccessCode
                    ' The device's own MacNum is excluded so that re-saving a device's current
                    ' access code does not report a conflict with itself.
                    CmdText &= "(A.AccessDialCode='" & FixString(CodeItem.DialCode) & "') AND (A.MacNum <> '" & FixString(CodeItem.MacNum) & "')"
                Case Else
                    ' Other code types use an exact match and include the device itself.
                    CmdText &= "(A.AccessDialCode='" & FixString(CodeItem.DialCode) & "')"
            End Select
            Using HybridPropsTable As DataTable = FillDataTable("HYBRIDPROPS", CmdText)
                For Each CodeRow In HybridPropsTable.Rows
                    AccessCode = CodeRow.Item("AccessDialCode")
                    CodeRec = New dbCodeItem
                    CodeRec.DialCode = AccessCode
                    ' Each result is tagged as SystemAccessCode whatever type CodeItem had,
                    ' because every row found here is a device access code. DialCode and
                    ' CurrentCode both hold the stored code.
                    CodeRec.CodeType = DeviceEnums.CodeTypes.SystemAccessCode
                    CodeRec.CurrentCode = AccessCode
                    CodeRec.MacNum = CodeRow.Item("MacNum")
                    CodeRec.DevType = CodeRow.Item("DevType")
                    Conflicts.Add(CodeRec)
                Next

                RetVal = True
            End Using ' HybridPropsTable

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Copies the first matching row into a new PropsRec and returns True. With no row, PropsRec is
    ''' left exactly as the caller passed it.
    ''' </summary>
    Public Function HybridProps_GetItem(ByVal MacNum As String, ByRef PropsRec As dbHybridProps) As Boolean
        Dim RetVal As Boolean = False
        Dim CmdText As String
        Dim PropsRow As DataRow

        Try
            CmdText = "SELECT * FROM HYBRIDPROPS WHERE (MacNum='" & FixString(MacNum) & "')"
            Using PropsTable As DataTable = FillDataTable("HYBRIDPROPS", CmdText)
                If PropsTable.Rows.Count > 0 Then
                    PropsRow = PropsTable.Rows(0)

                    ' PropsRec is replaced before the columns are copied. If a column holds
                    ' DBNull, the implicit conversion throws, the method returns False, and
                    ' PropsRec is left partly filled.
                    PropsRec = New dbHybridProps
                    PropsRec.MacNum = PropsRow("MacNum")
                    PropsRec.AccessDialCode = PropsRow("AccessDialCode")
                    PropsRec.DetectCardFaults = PropsRow("DetectCardFaults")
                    PropsRec.CrossPointsReset = PropsRow("CrossPointsReset")
                    PropsRec.ConfirmationTone = PropsRow("ConfirmationTone")
                    PropsRec.OWPreAnnounce = PropsRow("OWPreAnnounce")
                    PropsRec.SwitchFailNotify = PropsRow("SwitchFailNotify")
                    PropsRec.RingbackTimeout = PropsRow("RingbackTimeout")
                    PropsRec.QueueTimeout = PropsRow("QueueTimeout")
                    PropsRec.DigitalCorrect = PropsRow("DigitalCorrect")
                    PropsRec.DigitalInterval = PropsRow("DigitalInterval")
                    PropsRec.NTPCorrect = PropsRow("NTPCorrect")
                    PropsRec.NTPHour = PropsRow("NTPHour")
                    PropsRec.NTPMinutes = PropsRow("NTPMinutes")
                    PropsRec.AutoNumType = PropsRow("AutoNumType")
                    PropsRec.FirstAutoCode = PropsRow("FirstAutoCode")
                    PropsRec.AllowCodeConflicts = PropsRow("AllowCodeConflicts")
                    PropsRec.MicVOX = PropsRow("MicVOX")
                    PropsRec.DirectCtrlSense = PropsRow("DirectCtrlSense")
                    PropsRec.SilencePeriod = PropsRow("SilencePeriod")
                    PropsRec.EmergLevel = PropsRow("EmergLevel")
                    PropsRec.EmergRelayLevel = PropsRow("EmergRelayLevel")
                    PropsRec.SignGroup = PropsRow("SignGroup")
                    PropsRec.EmergXferPage = PropsRow("EmergXferPage")
                    PropsRec.EmergXferGroup = PropsRow("EmergXferGroup")
                    PropsRec.EmergXferTimeout = PropsRow("EmergXferTimeout")
                    PropsRec.AppServerAddr = PropsRow("AppServerAddr")
                    PropsRec.AppServerPort = PropsRow("AppServerPort")
                    PropsRec.CodecType = PropsRow("CodecType")

                    RetVal = True
                End If
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns the MacNum that owns a system access code. It returns an empty string when the code
    ''' is blank, when no row matches, or when two or more rows share the code.
    ''' </summary>
    Public Function HybridProps_GetMacForCode(ByVal SystemAccessCode As String) As String
        Dim RetVal As String = ""
        Dim CmdText As String

        Try
            If Not String.IsNullOrWhiteSpace(SystemAccessCode) Then
                CmdText = "SELECT MacNum FROM HYBRIDPROPS WHERE (AccessDialCode='" & FixString(SystemAccessCode) & "')"
                Using CodeTable As DataTable = FillDataTable("HYBRIDPROPS", CmdText)
                    ' Only an unambiguous single match is returned. Duplicate codes give "" so
                    ' that no device is picked at random.
                    If CodeTable.Rows.Count = 1 Then
                        RetVal = CodeTable.Rows(0).Item("MacNum")
                    End If
                End Using ' CodeTable
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Sets this device's CodecType to G711. The return value only means no exception occurred;
    ''' RecsChanged tells whether a row was actually updated.
    ''' </summary>
    Public Function HybridProps_ResetBadCodec(ByVal MacNum As String, ByVal ValidCodecs As List(Of DeviceEnums.Codecs), ByRef RecsChanged As Boolean) As Boolean
        Dim RetVal As Boolean

        Try
            RecsChanged = False
            Dim CmdText As String = "UPDATE HYBRIDPROPS SET CodecType=" & CInt(DeviceEnums.Codecs.G711) & " WHERE (MacNum='" & FixString(MacNum) & "')"
            ' When ValidCodecs is given, a condition on CodecType is built from their integer
            ' values with the third argument False and added to the WHERE clause. When ValidCodecs
            ' is Nothing or empty, no condition is added and the codec is set to G711
            ' unconditionally.
            If ValidCodecs IsNot Nothing AndAlso ValidCodecs.Count > 0 Then
                Dim CodecVals As List(Of Integer) = ValidCodecs.ConvertAll(Function(value) CInt(value))
                Dim FieldCond As String = Build_FieldMatchCond("CodecType", CodecVals, False)
                CmdText &= " AND " & FieldCond
            End If
            If PerformCommand(CmdText) > 0 Then RecsChanged = True
            RetVal = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    Public Function HybridProps_SetAccessDialCode(ByVal MacNum As String, ByVal DialCode As String) As Boolean
        Dim RetVal As Boolean = False
        Dim CmdText As String

        Try
            ' Writes the new code without checking conflicts or relays.
            ' HybridProps_GetCodeConflicts and HybridProps_SyncAfterAccessCodeChange cover those
            ' steps separately.
            CmdText = "UPDATE HYBRIDPROPS SET AccessDialCode='" & FixString(DialCode) & "' WHERE MacNum='" & FixString(MacNum) & "'"
            If PerformCommand(CmdText) > 0 Then RetVal = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    Public Function HybridProps_SetAppServer(ByVal MacNum As String, ByVal AppServerAddr As String, ByVal AppServerPort As Integer) As Boolean
        Dim RetVal As Boolean = False
        Dim CmdText As String

        Try
            ' The port is written as a bare integer and the address as a quoted, escaped string.
            CmdText = "UPDATE HYBRIDPROPS SET AppServerAddr='" & FixString(AppServerAddr) & "', AppServerPort=" & AppServerPort & " WHERE MacNum='" & FixString(MacNum) & "'"
            If PerformCommand(CmdText) > 0 Then RetVal = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    Public Function HybridProps_SetAutoNumProps(ByVal MacNum As String, ByVal AutoNumType As Integer, ByVal FirstAutoCode As String, ByVal AllowConflicts As Boolean) As Boolean
        Dim RetVal As Boolean = False
        Dim CmdText As String

        Try
            ' AutoNumType is written as the raw integer given, without checking it against
            ' DeviceEnums.AutoNumTypes.
            CmdText = "UPDATE HYBRIDPROPS SET AutoNumType=" & AutoNumType &
                ", FirstAutoCode='" & FixString(FirstAutoCode) &
                "', AllowCodeConflicts=" & FixBool(AllowConflicts) & " WHERE MacNum='" & FixString(MacNum) & "'"
            If PerformCommand(CmdText) > 0 Then RetVal = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    Public Function HybridProps_SetCardFaults(ByVal MacNum As String, ByVal DetectCardFaults As Boolean) As Boolean
        Dim RetVal As Boolean = False
        Dim CmdText As String

        Try
            CmdText = "UPDATE HYBRIDPROPS SET DetectCardFaults=" & FixBool(DetectCardFaults) & " WHERE MacNum='" & FixString(MacNum) & "'"
            If PerformCommand(CmdText) > 0 Then RetVal = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    Public Function HybridProps_SetCodecType(ByVal MacNum As String, ByVal CodecType As Integer, ByRef RecsChanged As Boolean) As Boolean
        Dim RetVal As Boolean

        Try
            RecsChanged = False
            ' The CodecType <> condition makes the update match nothing when the value is already
            ' stored. Example: stored 3, requested 3 gives 0 rows, so RecsChanged is False but the
            ' method still returns True.
            Dim CmdText As String = "UPDATE HYBRIDPROPS SET CodecType=" & CodecType & " WHERE (MacNum='" & FixString(MacNum) & "') AND (CodecType <> " & CodecType & ")"
            If PerformCommand(CmdText) > 0 Then RecsChanged = True
            RetVal = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    Public Function HybridProps_SetFirstAutoCode(ByVal MacNum As String, ByVal FirstAutoCode As String) As Boolean
        Dim RetVal As Boolean = False
        Dim CmdText As String

        Try
            CmdText = "UPDATE HYBRIDPROPS SET FirstAutoCode='" & FixString(FirstAutoCode) & "' WHERE MacNum='" & FixString(MacNum) & "'"
            If PerformCommand(CmdText) > 0 Then RetVal = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    Public Function HybridProps_SetNTPCorrectFlag(ByVal MacNum As String, ByVal NTPCorrect As Boolean, ByRef RecsChanged As Boolean) As Boolean
        Dim RetVal As Boolean

        Try
            RecsChanged = False
            ' BoolCond with the opposite value restricts the update to rows whose flag would
            ' actually change, so RecsChanged reports a real change and not just a matched device.
            Dim CmdText As String = "UPDATE HYBRIDPROPS SET NTPCorrect=" & FixBool(NTPCorrect) & " WHERE (MacNum='" & FixString(MacNum) & "') AND " & BoolCond("NTPCorrect", Not NTPCorrect)
            If PerformCommand(CmdText) > 0 Then RecsChanged = True
            RetVal = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Convenience overload that drops the change flag. Its result is the same success value the
    ''' five-argument overload returns.
    ''' </summary>
    Public Function HybridProps_SetNTPCorrectVals(ByVal MacNum As String, ByVal NTPCorrect As Boolean, ByVal NTPHour As Integer, ByVal NTPMinutes As Integer) As Boolean
        Dim RetVal As Boolean
        Dim RecsChanged As Boolean

        Try
            RetVal = HybridProps_SetNTPCorrectVals(MacNum, NTPCorrect, NTPHour, NTPMinutes, RecsChanged)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    Public Function HybridProps_SetNTPCorrectVals(ByVal MacNum As String, ByVal NTPCorrect As Boolean, ByVal NTPHour As Integer, ByVal NTPMinutes As Integer, ByRef RecsChanged As Boolean) As Boolean
        Dim RetVal As Boolean

        Try
            RecsChanged = False
            ' The update matches only when at least one of the flag, the hour or the minutes
            ' differs from what is stored. Example: stored True/2/30 and requested True/2/30
            ' changes nothing, while True/3/30 changes the row.
            Dim CmdText As String = "UPDATE HYBRIDPROPS SET NTPCorrect=" & FixBool(NTPCorrect) & ", NTPHour=" & NTPHour & ", NTPMinutes=" & NTPMinutes & " WHERE (MacNum='" & FixString(MacNum) & "') AND (" & BoolCond("NTPCorrect", Not NTPCorrect) & " OR (NTPHour <> " & NTPHour & ") OR (NTPMinutes <> " & NTPMinutes & "))"
            If PerformCommand(CmdText) > 0 Then RecsChanged = True
            RetVal = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Rewrites RELAYS848 rows that follow OldCode so they follow NewCode, and flags the owning
    ''' boxes as needing an update. When OldCode is empty or equal to NewCode, nothing runs and the
    ''' method returns True with AnyChanged False. It returns False if the state conditions cannot
    ''' be built or the commands fail.
    ''' </summary>
    Public Function HybridProps_SyncAfterAccessCodeChange(ByVal ForceSync As Boolean, ByVal OldCode As String, ByVal NewCode As String, ByRef AnyChanged As Boolean) As Boolean
        Dim RetVal As Boolean
        Dim CmdText, TableText, UpdateText As String
        Dim CmdTexts As New List(Of String)
        Dim AnyChanges As Boolean
        Dim RelayConds As String

        Try
            RetVal = True
            AnyChanged = False
            If (Len(OldCode) > 0) And (OldCode <> NewCode) Then
                Dim StateConds As String = StateConds_Build(DeviceEnums.StateConditionTypes.AllStatesButNotInitialized)
                If Len(StateConds) = 0 Then
                    RetVal = False
                    Exit Try
                End If
                Dim AlreadySynced As Boolean = False
                Dim HybridSysUsed As Boolean = False
                ' Unless forced, the method checks whether OldCode is still in use as a device
                ' access code, a virtual code or a channel dial code. Any such use counts as
                ' AlreadySynced. When ForceSync is set, these lookups are skipped and
                ' HybridSysUsed stays False.
                If Not ForceSync Then
                    HybridSysUsed = HybridProps_SystemAccessUsed(OldCode)
                    Dim VirtUsed As Boolean = VirtCodes_DialCodeUsed(OldCode)
                    Dim DialUsed As Boolean = DialCodes_UsedByChannel(OldCode, True)
                    AlreadySynced = HybridSysUsed Or VirtUsed Or DialUsed
                End If
                ' If some device still has OldCode as its access code, relays following it still
                ' have a valid target. In that case nothing is rewritten and the method returns
                ' True with no changes.
                If Not HybridSysUsed Then
                    ' Template for flagging boxes. {0} is the relay table and {1} is the relay
                    ' condition. Only boxes in the allowed states that are not already flagged,
                    ' and that own a matching relay, are set to UpdateRequired.
                    TableText = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) &
                        " WHERE " & BoolCond("UpdateRequired", False) &
                            " AND " & StateConds & " AND (EXISTS (SELECT A.MacNum" &
                                " FROM {0} AS A WHERE (A.MacNum=BOXES.MacNum) AND {1}))"
                    UpdateText = "UPDATE {0} SET {1}='" & FixString(NewCode) & "' WHERE ({1}='" & FixString(OldCode) & "')"
                    RelayConds = "(A.FollowFormat=" & DeviceEnums.CodeMapFormats.DialCodeOnly & ")"
                    ' When forced, or when OldCode is not used elsewhere, HybridSysFollow-format
                    ' relays whose FollowRelay is any HybridSysFollowFuncs value are moved too.
                    ' Otherwise only DialCodeOnly relays are moved.
                    If ForceSync Or Not AlreadySynced Then
                        Dim FollowVals As Integer() = [Enum].GetValues(GetType(DeviceEnums.HybridSysFollowFuncs))
                        Dim FuncCond As String = Build_FieldMatchCond("A.FollowRelay", FollowVals.ToList)
                        RelayConds = "(" & RelayConds & " OR ((A.FollowFormat=" & DeviceEnums.CodeMapFormats.HybridSysFollow & ") AND " & FuncCond & "))"
                    End If
                    ' For example, with OldCode "200" and NewCode "300" and no other use of "200",
                    ' boxes are flagged that own a relay with FollowCode '200' in DialCodeOnly
                    ' format or in HybridSysFollow format with a listed FollowRelay.
                    CmdText = String.Format("(A.FollowCode='{0}') AND {1}", FixString(OldCode), RelayConds)
                    CmdText = String.Format(TableText, "RELAYS848", CmdText)
                    ' The flagging statement is queued before the rename. Once FollowCode no
                    ' longer equals OldCode, its EXISTS test would match no relay and no box would
                    ' be flagged.
                    CmdTexts.Add(CmdText)
                    ' Follow Code
                    RelayConds = Replace(RelayConds, "A.FollowFormat", "FollowFormat")
                    RelayConds = Replace(RelayConds, "A.FollowRelay", "FollowRelay")
                    ' With an empty new code the matching relays are switched off (FollowCode
                    ' 'OFF', FollowRelay 0, format Unknown), not pointed at an empty code.
                    If Len(NewCode) = 0 Then
                        CmdText = "UPDATE RELAYS848 SET FollowCode='OFF', FollowRelay=0, FollowFormat=" & DeviceEnums.CodeMapFormats.Unknown &
                            " WHERE (FollowCode='" & FixString(OldCode) & "') AND " & RelayConds
                    Else
                        ' UpdateText fills {0} with the table and both {1} placeholders with the
                        ' column, giving SET FollowCode='new' WHERE (FollowCode='old'). The relay
                        ' format condition is then added to that.
                        CmdText = String.Format(UpdateText, "RELAYS848", "FollowCode")
                        CmdText &= " AND " & RelayConds
                    End If
                    CmdTexts.Add(CmdText)
                    If RetVal Then
                        Try
                            ' Both statements go to PerformMultiCommands together. AnyChanges
                            ' comes from that call and is passed back through AnyChanged, even
                            ' when the call reports failure.
                            If Not PerformMultiCommands(CmdTexts, AnyChanges) Then RetVal = False
                        Catch ex As Exception
                            RetVal = False
                            Trace.WriteLine(ex.ToString)
                        End Try
                        If AnyChanges Then AnyChanged = True
                    End If
                End If ' If SystemAccessCodes OK
            End If  ' If Len(OldCode) > 0

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns True when any HYBRIDPROPS row, including the caller's own device, uses DialCode as
    ''' its access code. A blank code always gives False without querying.
    ''' </summary>
    Public Function HybridProps_SystemAccessUsed(ByVal DialCode As String) As Boolean
        Dim RetVal As Boolean = False
        Dim CmdText As String

        Try
            If Not String.IsNullOrWhiteSpace(DialCode) Then
                CmdText = "SELECT COUNT(*) FROM HYBRIDPROPS WHERE (AccessDialCode='" & FixString(DialCode) & "')"
                If ExecuteIntQuery(CmdText) > 0 Then RetVal = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

#End Region ' HYBRIDPROPS Table Functions

#Region "ICDATA Table Functions"

    ''' <summary>
    ''' Stores CfgData for a device by updating its row or inserting a new one. A Nothing record or
    ''' a blank MacNum returns False without touching the table.
    ''' </summary>
    Public Function ICData_AddEdit(ByVal Rec As dbICData) As Boolean
        Dim RetVal As Boolean = False
        Dim CmdText As String

        Try
            If Rec IsNot Nothing Then
                Dim MacNum As String = Rec.MacNum
                Dim CfgData As String = Rec.CfgData
                If Not String.IsNullOrWhiteSpace(MacNum) Then
                    ' A blank CfgData is never stored. The device's row is deleted instead, and
                    ' the result is ICData_Delete's, which is True even if no row existed.
                    If String.IsNullOrWhiteSpace(CfgData) Then
                        If ICData_Delete(MacNum) Then RetVal = True
                    Else
                        CmdText = "SELECT COUNT(*) FROM ICDATA WHERE (MacNum='" & FixString(MacNum) & "')"
                        ' The existing-row count decides between UPDATE and INSERT, so at most one
                        ' row per MacNum is created through this method.
                        Dim Count As Integer = ExecuteIntQuery(CmdText)
                        Using DataCmd As DbCommand = GetDbCommand()
                            If Count > 0 Then
                                ' The placeholders are unnamed "?" markers bound by position, so
                                ' parameters are added in the order of the placeholders. That is
                                ' CfgData then MacNum here, and MacNum then CfgData for the
                                ' INSERT; swapping them would write the values into the wrong
                                ' columns.
                                DataCmd.CommandText = "UPDATE ICDATA SET CfgData=? WHERE MacNum=?"
                                DataCmd.Parameters.Add(GetDbParameter("@CfgData", CfgData))
                                DataCmd.Parameters.Add(GetDbParameter("@MacNum", MacNum))
                            Else
                                DataCmd.CommandText = "INSERT INTO ICDATA ([MacNum], [CfgData]) VALUES (?,?)"
                                DataCmd.Parameters.Add(GetDbParameter("@MacNum", MacNum))
                                DataCmd.Parameters.Add(GetDbParameter("@CfgData", CfgData))
                            End If
                            Dim RecsChanged As Integer = PerformCommand(DataCmd)
                            ' Success requires exactly one affected row. Zero rows, or several
                            ' rows sharing the MacNum, give False.
                            If RecsChanged = 1 Then RetVal = True
                        End Using ' DataCmd
                    End If ' If CfgData not empty
                End If ' If MacNum not empty
            End If  ' If Rec IsNot Nothing
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Removes a device's ICDATA row. The affected-row count is ignored, so it returns True
    ''' whenever no exception occurred, whether or not a row existed.
    ''' </summary>
    Public Function ICData_Delete(ByVal MacNum As String) As Boolean

        Try
            Dim CmdText As String = "DELETE FROM ICDATA WHERE (MacNum='" & FixString(MacNum) & "')"
            PerformCommand(CmdText)
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return False
    End Function

    Public Function ICData_GetItem(ByVal MacNum As String, ByRef Rec As dbICData) As Boolean
        Dim RetVal As Boolean = False
        Dim CmdText As String

        Try
            ' Rec is cleared first, so a caller gets Nothing when no row matches or when the query
            ' fails before a record is created.
            Rec = Nothing
            CmdText = "SELECT * FROM ICDATA WHERE (MacNum='" & FixString(MacNum) & "')"
            Using Icdata As DataTable = FillDataTable("ICDATA", CmdText)
                If Icdata.Rows.Count > 0 Then
                    Dim ICDataRow As DataRow = Icdata.Rows(0)
                    Rec = New dbICData
                    Rec.MacNum = ICDataRow("MacNum")
                    ' A DBNull in CfgData makes this assignment throw. The method then returns
                    ' False with Rec already created and MacNum already set.
                    Rec.CfgData = ICDataRow("CfgData")
                    RetVal = True
                End If
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return RetVal
    End Function

#End Region ' ICDATA Table Functions


End Class
