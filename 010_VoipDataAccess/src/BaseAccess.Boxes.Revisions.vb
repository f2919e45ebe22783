Imports System.Data.Common
Imports System.Data.SQLite
Imports Nortavio.Common
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Public Functions - BOXES"

    ''' <summary>
    ''' set the NumRelays field
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <param name="NumRelays"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Boxes_SetNumRelays(MacNum As String,
                                       NumRelays As Integer) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            Cmd = "UPDATE BOXES" &
            " SET Relays=" &
            NumRelays &
            " WHERE (MacNum='" &
            FixString(MacNum) &
            "')"
            ' Success needs exactly one updated row. An unknown MAC gives 0 and more than one row
            ' with the same MacNum also fails. SQLite counts matched rows, so writing the value
            ' that is already stored still counts as 1.
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            ' Exceptions are only traced, and the caller sees false in the same way as when no row
            ' matched.
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function

    ''' <summary>
    ''' set the NumSerialPorts field
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <param name="NumSerialPorts"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Boxes_SetNumSerialPorts(MacNum As String, NumSerialPorts As Integer) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            Cmd = "UPDATE BOXES" &
            " SET SerialPorts=" &
            NumSerialPorts &
            " WHERE (MacNum='" &
            FixString(MacNum) &
            "')"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function

    ''' <summary>
    ''' set the NumVirtRelays field
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <param name="NumRelays"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Boxes_SetNumVirtRelays(MacNum As String,
                                           NumRelays As Integer) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            Cmd = "UPDATE BOXES" &
            " SET VirtRelays=" &
            NumRelays &
            " WHERE (MacNum='" &
            FixString(MacNum) &
            "')"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function

    ''' <summary>
    ''' set the NumFlashers field
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <param name="NumFlashers"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Boxes_SetNumFlashers(MacNum As String,
                                         NumFlashers As Integer) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            Cmd = "UPDATE BOXES" &
            " SET Flashers=" &
            NumFlashers &
            " WHERE (MacNum='" &
            FixString(MacNum) &
            "')"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function

    ''' <summary>
    ''' change the stored version of the OneWayFlag field in BOXES
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <param name="OneWayFlag"></param>
    ''' <param name="RecsChanged"></param>
    ''' <returns></returns>
    Public Function Boxes_SetOneWayGlobal(MacNum As String,
         OneWayFlag As Boolean, ByRef RecsChanged As Boolean) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String
            Dim CurrentValue As Boolean

            ' This is reset first so the caller never sees a true left from a previous call.
            RecsChanged = False

            'see what is stored currently and if already set then don't change it
            Cmd = "SELECT OneWayFlag FROM BOXES" & " WHERE (MacNum='" & FixString(MacNum) & "')"
            CurrentValue = ExecuteBoolQuery(Cmd)
            ' No write happens when the stored value already equals the one passed in. That case
            ' returns true with RecsChanged false.
            If CurrentValue = OneWayFlag Then
                'already set to value passed in
                Success = True
            Else
                'change the value now - then check number of records affected
                Cmd = "UPDATE BOXES" & " SET OneWayFlag=" & FixBool(OneWayFlag) & " WHERE (MacNum='" & FixString(MacNum) & "')"
                ' Unlike the single-field setters, any positive row count is accepted here, not
                ' exactly one.
                If PerformCommand(Cmd) > 0 Then
                    RecsChanged = True
                    Success = True
                End If
            End If
            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function

    Public Function Boxes_SetPlatformRev(MacNum As String,
                                         PlatformRev As String) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            Cmd = "UPDATE BOXES" &
            " SET PlatformRev='" &
            FixString(PlatformRev) &
            "' WHERE (MacNum='" &
            FixString(MacNum) &
            "')"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function


    ''' <summary>
    ''' change the stored version of the PlatformTag field in BOXES
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <param name="PlatformTag"></param>
    ''' <returns></returns>
    Public Function Boxes_SetPlatformTag(MacNum As String,
                                         PlatformTag As String) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            Cmd = "UPDATE BOXES" &
            " SET PlatformTag='" &
            FixString(PlatformTag) &
            "' WHERE (MacNum='" &
            FixString(MacNum) &
            "')"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function

    ''' <summary>
    ''' change the stored version of the ReplaceMajor, ReplaceMinor & ReplaceBuild fields in BOXES
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <param name="VersObj"></param>
    ''' <returns></returns>
    Public Function Boxes_SetReplaceRev(MacNum As String, VersObj As Version) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            ' Version.Build is -1 for a Version built from major and minor only. For example, New
            ' Version(2, 5) stores ReplaceMajor=2, ReplaceMinor=5, ReplaceBuild=-1. A null VersObj
            ' throws here and the method returns false.
            Cmd = "UPDATE BOXES" &
            " SET ReplaceMajor=" _
            & VersObj.Major _
            & ", ReplaceMinor=" _
            & VersObj.Minor _
            & ", ReplaceBuild=" _
            & VersObj.Build _
            & " WHERE (MacNum='" &
            FixString(MacNum) &
            "')"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function

    Public Function Boxes_SetReplaceRev(MacNum As String, VersObj As Version, ReplaceStartup As String) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            ' The version and ReplaceStartup go in one statement, so either all four columns
            ' change or none do.
            Cmd = "UPDATE BOXES" &
            " SET ReplaceMajor=" _
            & VersObj.Major _
            & ", ReplaceMinor=" _
            & VersObj.Minor _
            & ", ReplaceBuild=" _
            & VersObj.Build _
            & ", ReplaceStartup='" _
            & FixString(ReplaceStartup) _
            & "' WHERE (MacNum='" _
            & FixString(MacNum) _
            & "')"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function

    ''' <summary>
    ''' Sets the ReplaceStartup field
    ''' </summary>
    Public Function Boxes_SetReplaceStartup(MacNum As String,
                                            ReplaceStartup As String) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            Cmd = "UPDATE BOXES" _
            & " SET ReplaceStartup='" _
            & FixString(ReplaceStartup) _
            & "' WHERE (MacNum='" _
            & FixString(MacNum) _
            & "')"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function

    Public Function Boxes_SetResetRequired(IsRequired As Boolean,
                                           MacNum As String) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            Cmd = "UPDATE BOXES SET ResetRequired=" & FixBool(IsRequired) & " WHERE MacNum='" &
                FixString(MacNum) & "'"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return Success
        End Try
    End Function

    Public Function Boxes_SetScanState(MacNum As String,
                                       ScanState As Integer) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            Cmd = "UPDATE BOXES SET ScanState=" & ScanState & " WHERE MacNum='" &
                FixString(MacNum) & "'"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return Success
        End Try
    End Function

    ''' <summary>
    ''' change the StartupRev field in BOXES
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <param name="StartupRev"></param>
    ''' <returns></returns>
    Public Function Boxes_SetStartupRev(MacNum As String,
                                        StartupRev As String) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            Cmd = "UPDATE BOXES" &
            " SET StartupRev='" &
            FixString(StartupRev) &
            "' WHERE (MacNum='" &
            FixString(MacNum) &
            "')"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return Success
        End Try
    End Function

    ''' <summary>
    ''' change the stored version of the SVerMajor, SVerMinor & SVerBuild fields in BOXES
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <param name="VersObj"></param>
    ''' <returns></returns>
    Public Function Boxes_SetSoftwareRev(MacNum As String, VersObj As Version) As Boolean
        Try
            Dim Cmd As String
            ' Success starts true here and is only cleared when the BOXES update does not hit
            ' exactly one row.
            Dim Success As Boolean = True

            ' The same rule applies as for the replace version: a two-part Version stores
            ' SoftwareBuild=-1.
            Cmd = "UPDATE BOXES" &
            " SET SoftwareMajor=" _
            & VersObj.Major _
            & ", SoftwareMinor=" _
            & VersObj.Minor _
            & ", SoftwareBuild=" _
            & VersObj.Build _
            & " WHERE (MacNum='" &
            FixString(MacNum) &
            "')"
            If PerformCommand(Cmd) <> 1 Then
                Success = False
            Else
                'also update the SECUREBOXES table if it exists there...  But also no need to check the return value if there isn't a record there
                Cmd = "UPDATE SECUREBOXES" &
                " SET SoftwareMajor=" _
                & VersObj.Major _
                & ", SoftwareMinor=" _
                & VersObj.Minor _
                & ", SoftwareBuild=" _
                & VersObj.Build _
                & " WHERE (MacNum='" &
                FixString(MacNum) &
                "')"
                ' SECUREBOXES is updated only after BOXES matched one row, and its row count is
                ' ignored because the MAC may have no record there. If this statement throws,
                ' false is returned although BOXES has already changed.
                PerformCommand(Cmd)
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' change the stored version of the TimeRev field in BOXES
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <param name="TimeRev"></param>
    ''' <returns></returns>
    Public Function Boxes_SetTimeRev(MacNum As String,
                                     TimeRev As String) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            Cmd = "UPDATE BOXES" &
            " SET TimeRev='" &
            FixString(TimeRev) &
            "' WHERE (MacNum='" &
            FixString(MacNum) &
            "')"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return Success
        End Try
    End Function

    ''' <summary>
    ''' change the stored version of the ToolVersMajor and ToolVersMinor fields in BOXES
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <param name="VersObj"></param>
    ''' <returns></returns>
    ''' <remarks>This should only be used to save a version if it is higher than what is already there...</remarks>
    Public Function Boxes_SetToolRev(MacNum As String,
                                     VersObj As Version) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            ' Only Major and Minor are stored; Build and Revision are dropped. The stored value is
            ' overwritten whatever it was, so any check that the new version is higher has to
            ' happen before this call.
            Cmd = "UPDATE BOXES" &
            " SET ToolVersMajor=" &
            VersObj.Major &
            ", ToolVersMinor=" &
            VersObj.Minor &
            " WHERE (MacNum='" &
            FixString(MacNum) &
            "')"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return Success
        End Try
    End Function

    ''' <summary>
    ''' change the stored version of the UseDefaults
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <param name="UseDefaults"></param>
    ''' <returns></returns>
    Public Function Boxes_SetUseDefaults(MacNum As String,
                                         UseDefaults As Boolean) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            Cmd = "UPDATE BOXES" &
            " SET UseDefaults=" &
            FixBool(UseDefaults) &
            " WHERE (MacNum='" &
            FixString(MacNum) &
            "')"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return Success
        End Try
    End Function

    ''' <summary>
    ''' change the use secure setting in database for MAC.
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <param name="UseSecure"></param>
    ''' <returns></returns>
    Public Function Boxes_SetUseSecure(MacNum As String,
                                       UseSecure As Boolean,
                                       AskedUnsecure As Boolean) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            ' Both flags are written in one statement, so they cannot end up out of step with each
            ' other.
            Cmd = "UPDATE BOXES" &
            " SET UseSecure=" &
            FixBool(UseSecure) &
            ", AskedUnsecure=" &
            FixBool(AskedUnsecure) &
            " WHERE (MacNum='" &
            FixString(MacNum) &
            "')"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return Success
        End Try
    End Function

    ''' <summary>
    ''' Set the WasRecovered field in BOXES to the passed-in setting
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <param name="WasRecovered"></param>
    ''' <returns></returns>
    Public Function Boxes_SetWasRecovered(MacNum As String,
                                          WasRecovered As Boolean) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            Cmd = "UPDATE BOXES" &
            " SET WasRecovered=" &
            FixBool(WasRecovered) &
            " WHERE (MacNum='" &
            FixString(MacNum) &
            "')"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return Success
        End Try
    End Function

    ''' <summary>
    ''' Set the WasVerified field in BOXES to the passed-in setting
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <param name="WasVerified"></param>
    ''' <returns></returns>
    Public Function Boxes_SetWasVerified(MacNum As String,
                                         WasVerified As Boolean) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            Cmd = "UPDATE BOXES" &
            " SET WasVerified=" &
            FixBool(WasVerified) &
            " WHERE (MacNum='" &
            FixString(MacNum) &
            "')"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return Success
        End Try
    End Function

    ''' <summary>
    ''' Set the rescan required flag for the given mac in BOXES
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <returns></returns>
    Public Function Boxes_SetRescanRequiredByMac(MacNum As String) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            ' The box data is removed only after the scan state update touched at least one row.
            ' Success needs both steps. If the removal fails, the new ScanState stays in place and
            ' false is returned.
            Cmd = "UPDATE BOXES SET ScanState=" & CInt(DeviceEnums.ScanStates.StateRescan) & " WHERE MacNum='" &
                FixString(MacNum) & "'"
            If PerformCommand(Cmd) > 0 Then
                If Devices_RemoveBoxData(MacNum, False) Then
                    Success = True
                End If

            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return Success
        End Try
    End Function

    ''' <summary>
    ''' set the SecureStamp with a value if a certain result meaning this box is active over at SecureMain...  If there is not an active entry,
    ''' this function should clear out the SecureStamp value making it empty.
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Boxes_SetSecureMainActiveStamp(MacNum As String, SecureStamp As String) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            ' Per the summary, passing an empty stamp is how an inactive box has its SecureStamp
            ' cleared.
            Cmd = "UPDATE BOXES" &
            " SET SecureStamp='" &
            FixString(SecureStamp) &
            "' WHERE (MacNum='" &
            FixString(MacNum) &
            "')"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return Success
        End Try
    End Function

    ''' <summary>
    ''' set the UpdateRequired field
    ''' </summary>
    ''' <param name="IsRequired"></param>
    ''' <param name="MacNum"></param>
    ''' <returns></returns>
    Public Function Boxes_SetUpdateRequired(IsRequired As Boolean, MacNum As String) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            'set the UpdateRequired flag
            Cmd = "UPDATE BOXES SET UpdateRequired=" & FixBool(IsRequired)
            ' Clearing UpdateRequired also clears WasReplaced and UseDefaults. Setting it to true
            ' leaves those two as they are.
            If IsRequired = False Then
                'if they are sending false then we want to be sure that the other two get cleared also
                Cmd &= ", WasReplaced=" & FixBool(False) & ", UseDefaults=" & FixBool(False)
            End If
            Cmd &= " WHERE MacNum='" & FixString(MacNum) & "'"
            If PerformCommand(Cmd) = 1 Then Success = True

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return Success
        End Try
    End Function

    ''' <summary>
    ''' set the UpdateRequired field for all the given MACs in the list.  This reads from BOXES and finds the records with the given MACs and then updates the field
    ''' there.
    ''' </summary>
    ''' <param name="IsRequired"></param>
    ''' <param name="MacsToSet"></param>
    ''' <returns></returns>
    Public Function Boxes_SetUpdateRequired(IsRequired As Boolean, MacsToSet As IEnumerable(Of String)) As Boolean
        Dim Success As Boolean = False
        Try
            If MacsToSet Is Nothing Then Return True
            ' Count enumerates the sequence once before the loop enumerates it again. A null or
            ' empty sequence is treated as nothing to do and returns true.
            If MacsToSet.Count = 0 Then Return True

            'build the sql command text
            Dim Cmd As String = "SELECT MacNum, UpdateRequired, WasReplaced, UseDefaults FROM BOXES WHERE "

            ' Setting to true only picks rows whose flag is still false and whose state passes the
            ' filter. MACs already flagged, or excluded by state, are never found below and are
            ' left as they are.
            If IsRequired Then
                'if we are setting to true then only set the MACs that do not have update flag on already - do not touch ones that have been updated already
                Cmd &= BoolCond("UpdateRequired", False)

                'Also only set if box is in any state except not initialized
                Dim sStates As String = StateConds_Build(DeviceEnums.StateConditionTypes.AllStatesButNotInitialized)
                ' If StateConds_Build gives an empty string, no state filter is added and only the
                ' UpdateRequired condition applies.
                If Len(sStates) > 0 Then Cmd &= " AND " & sStates

            Else
                'if we are clearing, we want to make sure the other record fields get cleared out
                Cmd &= BoolCond("UpdateRequired", True) & " OR "
                Cmd &= BoolCond("WasReplaced", True) & " OR "
                Cmd &= BoolCond("UseDefaults", True)

            End If

            'Finally sort the records by MAC
            Cmd &= " ORDER BY MacNum"

            Const TableName = "BOXES"

            'now read the matching records in the Boxes table
            Using dt As New DataTable(TableName)

                Using da As DbDataAdapter = GetDbDataAdapter(Cmd)

                    'build the data adapter and table
                    da.FillSchema(dt, SchemaType.Source)

                    'fill the rows into the table
                    da.Fill(dt)

                    'see if any records found
                    If dt.Rows.Count = 0 Then Return True

                    'find matching rows
                    Dim dr As DataRow
                    Dim AnyChanged As Boolean = False
                    For Each Mac As String In MacsToSet
                        If Mac <> "00-00-00-00-00-00" Then
                            ' Rows.Find needs the primary key that FillSchema with
                            ' SchemaType.Source loaded from BOXES. Without that schema step Find
                            ' throws MissingPrimaryKeyException, so FillSchema must stay before
                            ' Fill.
                            dr = dt.Rows.Find(Mac)
                            If dr IsNot Nothing Then
                                dr.Item("UpdateRequired") = IsRequired
                                If IsRequired = False Then
                                    'if they are sending false then we want to be sure that the other two get cleared also
                                    dr.Item("WasReplaced") = False
                                    dr.Item("UseDefaults") = False

                                End If
                                ' Only rows found for a requested MAC are modified. The other
                                ' selected rows keep RowState Unchanged, and the adapter update
                                ' writes only modified rows.
                                AnyChanged = True
                            End If
                        End If
                    Next
                    ' The command builder and the write are skipped when nothing changed, so a
                    ' list with no matching MACs causes no database write.
                    If AnyChanged Then

                        'build the command builder to do the updates
                        Using cb As DbCommandBuilder = GetDbCommandBuilder(da)
                            da.UpdateCommand = cb.GetUpdateCommand

                            'perform the update
                            PerformUpdate(da, dt)
                        End Using

                    End If

                    ' This is true once the write finishes, even if only some of the given MACs
                    ' were found.
                    Success = True
                End Using
            End Using

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return Success
        End Try
    End Function

    ''' <summary>
    ''' set update required for devices with no device group
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Boxes_SetUpdateRequiredForDefaultGroup() As Boolean
        ' With no argument, the condition is GroupCache.
        Return Boxes_SetUpdateRequiredForDefaultGroup(DeviceEnums.DevConditionTypes.GroupCache)
    End Function

    Public Function Boxes_SetUpdateRequiredForDefaultGroup(CondType As DeviceEnums.DevConditionTypes) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            Dim DevCondsPart As String = DevConds_Build(New DevConditionParams(CondType))
            Dim StateCondsPart As String = StateConds_Build(DeviceEnums.StateConditionTypes.AllStatesButNotInitialized)
            ' The update runs only when both condition strings are non-empty. Otherwise the method
            ' returns false without touching the table, so the WHERE never ends in an empty
            ' operand after AND.
            If DevCondsPart.Length > 0 And StateCondsPart.Length > 0 Then

                ' Only rows still false, in the default group and matching both conditions are
                ' changed. Rows already flagged keep their value.
                Cmd = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) & " WHERE " & BoolCond("UpdateRequired", False) &
                        " AND " & BoolCond("HasDefaultGroup", True) & " AND " & StateCondsPart & " AND " & DevCondsPart
                ' The affected row count is ignored, so zero matches still returns true.
                PerformCommand(Cmd)
                Success = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        ' Any exception is traced and false is returned.
        Return Success
    End Function

    ''' <summary>
    ''' set update required for all devices that match the given condition
    ''' </summary>
    ''' <param name="CondType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Boxes_SetUpdateRequiredForDevCondition(CondType As DeviceEnums.DevConditionTypes) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String

            Dim DevCondsPart As String = DevConds_Build(New DevConditionParams(CondType))
            Dim StateCondsPart As String = StateConds_Build(DeviceEnums.StateConditionTypes.AllStatesButNotInitialized)
            ' As in the default-group version, both condition strings must be non-empty or nothing
            ' runs and false is returned.
            If DevCondsPart.Length > 0 And StateCondsPart.Length > 0 Then

                Cmd = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) & " WHERE " & BoolCond("UpdateRequired", False) &
                        " AND " & StateCondsPart & " AND " & DevCondsPart
                ' The row count is not checked, so matching no devices still counts as success.
                PerformCommand(Cmd)
                Success = True
            End If
            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function

    ''' <summary>
    ''' return the list of MACs affected by this set also
    ''' </summary>
    ''' <param name="CondType"></param>
    ''' <param name="MacList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Boxes_SetUpdateRequiredForDevCondition(CondType As DeviceEnums.DevConditionTypes, ByRef MacList As List(Of String)) As Boolean
        Dim Success As Boolean = False
        Try
            Dim Cmd As String
            ' The caller always gets a new list, even when the conditions are empty and nothing
            ' runs.
            MacList = New List(Of String)

            Dim DevCondsPart As String = DevConds_Build(New DevConditionParams(CondType))
            Dim StateCondsPart As String = StateConds_Build(DeviceEnums.StateConditionTypes.AllStatesButNotInitialized)
            If DevCondsPart.Length > 0 And StateCondsPart.Length > 0 Then
                ' Every returned row is flagged, so MacList holds exactly the MACs written, in
                ' MacNum order.
                Cmd = "SELECT MacNum, UpdateRequired FROM BOXES WHERE " & BoolCond("UpdateRequired", False) & " AND " & DevCondsPart & " AND " & StateCondsPart & " ORDER BY MacNum"
                Dim Mac As String
                Const TableName = "BOXES"
                Using dt As New DataTable(TableName)
                    Using da As DbDataAdapter = GetDbDataAdapter(Cmd)
                        da.FillSchema(dt, SchemaType.Source)
                        da.Fill(dt)
                        ' With no matching rows nothing is written, Success is still true and
                        ' MacList stays empty.
                        If dt.Rows.Count > 0 Then
                            For Each dr As DataRow In dt.Rows
                                Mac = dr.Item("MacNum")
                                dr.Item("UpdateRequired") = True
                                MacList.Add(Mac)
                            Next
                            Using cb As DbCommandBuilder = GetDbCommandBuilder(da)
                                da.UpdateCommand = cb.GetUpdateCommand
                                PerformUpdate(da, dt)
                            End Using
                        End If
                        Success = True
                    End Using
                End Using
            End If
            Return Success
        Catch ex As Exception
            ' If the write fails, MacList is emptied, so the caller never acts on MACs whose flag
            ' was not saved.
            If Success = False Then
                If MacList IsNot Nothing Then
                    MacList.Clear()
                End If
            End If
            Trace.WriteLine(ex.ToString)
            Return Success
        End Try
    End Function

#End Region

End Class
