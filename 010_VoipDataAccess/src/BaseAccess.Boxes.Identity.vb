' These methods read and change rows of the BOXES table, each row found by its MacNum. Every
' method builds an SQL string, runs it through PerformCommand, ExecuteIntQuery or FillDataTable,
' writes any exception to Trace and returns False instead of throwing. Most setters change one
' column and return True only when PerformCommand reports exactly one affected row.
' Boxes_SetIgnored resets a box's flags and then removes its device data. Boxes_SetNameWithSynch
' renames a box and then carries the new name into the box list, SECUREBOXES, and single channel
' and SIP descriptions.
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports Nortavio.Common

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "BOXES Table Functions"

    ''' <summary>
    ''' Deletes every ScanState 0 row whose IPAddress is also held by a row with a different MacNum.
    ''' For example, row A (ScanState 0) and row B (ScanState 4) share one address, so A is deleted
    ''' and B stays. Returns True whenever the command runs without an exception, even if nothing
    ''' was deleted.
    ''' </summary>
    Public Function Boxes_RemoveConflictingUnknownBoxes() As Boolean
        Try
            ' Inside the subquery, BOXES refers to the outer row being tested for deletion, and
            ' alias B is any other row.
            Dim CmdText As String = "DELETE FROM BOXES WHERE " & _
              "(ScanState=0) AND " & _
              "(EXISTS (SELECT B.MacNum FROM BOXES AS B WHERE " & _
                "(B.IPAddress=BOXES.IPAddress) AND " & _
                "(B.MacNum <> BOXES.MacNum)))"
            PerformCommand(CmdText)
            Return True
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True only when the MacNum row has UpdateRequired set and also meets the StateForUpdate
    ''' conditions from StateConds_Build. Any failure gives False.
    ''' </summary>
    Public Function Boxes_RequiresUpdate(ByVal MacNum As String) As Boolean
        Dim CmdText As String
        Dim AnsVal As Boolean = False

        Try

            Dim StateConds As String = StateConds_Build(StateConditionTypes.StateForUpdate)
            ' If StateConds_Build returns an empty string, no query runs and the result stays
            ' False. Without this check the SQL would end in a dangling "AND ".
            If StateConds.Length > 0 Then
                CmdText = "SELECT COUNT(*) FROM BOXES WHERE " & _
                  "(MacNum='" & FixString(MacNum) & "') AND " & _
                  BoolCond("UpdateRequired", True) & " AND " & _
                    StateConds

                If ExecuteIntQuery(CmdText) > 0 Then
                    AnsVal = True
                End If
            End If
            Return AnsVal

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return AnsVal
        End Try
    End Function

    ''' <summary>
    ''' Clears JustScanned on every row, since there is no WHERE clause. Returns True unless the
    ''' command throws.
    ''' </summary>
    Public Function Boxes_ResetAllJustScanned() As Boolean
        Try
            Dim CmdText As String

            CmdText = "UPDATE BOXES SET JustScanned=" & FixBool(False)
            PerformCommand(CmdText)
            Return True

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Recs is always replaced by a new list, so the caller's previous list is never appended to. A
    ''' blank search string leaves through Exit Function with the default return value False and an
    ''' empty list. An unknown category returns True with an empty list.
    ''' </summary>
    Public Function Boxes_SearchByCategory(ByVal SearchString As String, ByVal catID As SearchCategories, ByRef Recs As List(Of dbSearchItem)) As Boolean
        Dim AnyData As Boolean = False
        Try
            ' AnyData is the flag the Finally block checks. It becomes False only for blank input
            ' or an exception, and then the list is cleared.
            AnyData = True
            Recs = New List(Of dbSearchItem)

            SearchString = Trim(SearchString)
            If Len(SearchString) = 0 Then
                AnyData = False
                Exit Function
            End If

            Dim FieldName As String
            Select Case catID
                Case SearchCategories.BoxName : FieldName = "BoxName"
                Case SearchCategories.MacNum : FieldName = "MacNum"

                Case SearchCategories.IpAddr : FieldName = "IPAddress"
                Case SearchCategories.HostName : FieldName = "HostName"

                ' An empty FieldName skips the query below, so an unsupported category is not an
                ' error.
                Case Else : FieldName = ""
            End Select

            If FieldName.Length > 0 Then
                ' This is a substring match that skips ScanState 10 rows, which are the rows
                ' Boxes_SetIgnored marks. For example, " 10.0 " with IpAddr trims to "10.0" and
                ' becomes IPAddress LIKE '%10.0%' ORDER BY IPAddress.
                Dim CmdText As String = "SELECT * FROM BOXES WHERE (ScanState <> 10) AND (" & FieldName & " LIKE '%" & FixString(SearchString) & "%') ORDER BY " & FieldName

                Using TempTable As DataTable = FillDataTable("BOXES", CmdText)
                    For Each Ritem As DataRow In TempTable.Rows
                        Dim NewItem As New dbSearchItem
                        ' Values are assigned straight from the row. A column that fails to
                        ' convert throws, which is caught, and the Finally block then empties the
                        ' partly filled list.
                        NewItem.MacNum = Ritem.Item("MacNum")
                        NewItem.IPAddr = Ritem.Item("IPAddress")
                        NewItem.BoxName = Ritem.Item("BoxName")
                        NewItem.DevType = Ritem.Item("DevType")
                        NewItem.ScanState = Ritem.Item("ScanState")
                        NewItem.OneWayFlag = Ritem.Item("OneWayFlag")

                        ' MatchValue holds the searched column's value. For the HostName category
                        ' this is the only place the host name is copied into the item.
                        NewItem.MatchValue = Ritem.Item(FieldName)

                        Recs.Add(NewItem)
                    Next Ritem
                End Using

            End If
            Return True

        Catch ex As Exception
            AnyData = False
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' The Recs check guards against Recs being unset if an exception happens before the
            ' new list is created.
            If Not AnyData AndAlso Recs IsNot Nothing Then
                Recs.Clear()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Returns True only when exactly one row was updated. An unknown MacNum gives zero rows and
    ''' False.
    ''' </summary>
    Public Function Boxes_SetActiveIPAddr(ByVal MacNum As String, ByVal IPAddr As String) As Boolean
        Dim CmdText As String
        Dim RecsChanged As Boolean = False
        Try
            CmdText = "UPDATE BOXES SET IPAddress='" & FixString(IPAddr) & "' WHERE " & _
               "(MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(CmdText) = 1 Then
                RecsChanged = True
            End If
            Return RecsChanged
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return RecsChanged
        End Try
    End Function

    ''' <summary>
    ''' The integer is concatenated directly into the SQL. Because the Return comes after the Try,
    ''' an exception falls through to False.
    ''' </summary>
    Public Function Boxes_SetCommState(ByVal MacNum As String, ByVal CommState As Integer) As Boolean
        Dim CmdText As String
        Dim ValChanged As Boolean = False

        Try
            CmdText = "UPDATE BOXES SET CommState=" & CommState & " WHERE (MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(CmdText) = 1 Then
                ValChanged = True
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
        Return ValChanged

    End Function

    ''' <summary>
    ''' A negative DevType skips the update entirely and returns False.
    ''' </summary>
    Public Function Boxes_SetDevType(ByVal MacNum As String, ByVal DevType As Integer) As Boolean
        Dim CmdText As String
        Dim FieldChanged As Boolean = False
        Try
            If DevType >= 0 Then
                CmdText = "UPDATE BOXES SET DevType=" & DevType & " WHERE MacNum='" & FixString(MacNum) & "'"
                If PerformCommand(CmdText) = 1 Then
                    FieldChanged = True
                End If
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
        Return FieldChanged

    End Function

    ''' <summary>
    ''' A negative OrigType skips the update entirely and returns False.
    ''' </summary>
    Public Function Boxes_SetOrigType(ByVal MacNum As String, ByVal OrigType As Integer) As Boolean
        Dim CmdText As String
        Dim FieldChanged As Boolean = False
        Try
            If OrigType >= 0 Then
                CmdText = "UPDATE BOXES SET OrigType=" & OrigType & " WHERE MacNum='" & FixString(MacNum) & "'"
                If PerformCommand(CmdText) = 1 Then
                    FieldChanged = True
                End If
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
        Return FieldChanged

    End Function

    ''' <summary>
    ''' Sets the dial code length for one box only. The overload below applies a length to every
    ''' qualifying box.
    ''' </summary>
    Public Function Boxes_SetDialCodeLength(ByVal MacNum As String, ByVal DialCodeLength As Integer) As Boolean
        Dim CmdText As String
        Dim RecsChanged As Boolean = False
        Try
            CmdText = "UPDATE BOXES SET dialcodelength=" & DialCodeLength & " WHERE (MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(CmdText) = 1 Then
                RecsChanged = True
            End If
            Return RecsChanged
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return RecsChanged
        End Try

    End Function

    ''' <summary>
    ''' Applies the length to every ScanState 4 box that meets the UsesCodes device conditions, and
    ''' flags each changed box with UpdateRequired. The return value is False only when
    ''' DevConds_Build gives an empty string or an exception occurs. AnyChanged says whether any row
    ''' was updated.
    ''' </summary>
    Public Function Boxes_SetDialCodeLength(ByVal DialCodeLength As Integer, ByRef AnyChanged As Boolean) As Boolean
        Try
            Dim CmdText As String
            Dim AnsVal As Boolean = True
            AnyChanged = False
            Dim DevConds As String = DevConds_Build(New DevConditionParams(DevConditionTypes.UsesCodes))
            ' An empty condition string would leave a dangling "AND", so the method reports
            ' failure instead of running the command.
            If DevConds.Length = 0 Then
                AnsVal = False
            Else
                ' The "<>" test means boxes already at this length are neither rewritten nor
                ' flagged. For example, with length 4 and qualifying boxes at 3, 4 and 5, two rows
                ' change and AnyChanged becomes True.
                CmdText = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) & ", dialcodelength=" & DialCodeLength & " WHERE " & _
                  "(dialcodelength <> " & DialCodeLength & ") AND " & _
                  "(ScanState=4) AND " & DevConds
                If PerformCommand(CmdText) > 0 Then
                    AnyChanged = True
                End If
            End If
            Return AnsVal
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stores the group name text for one box. True only when one row matches.
    ''' </summary>
    Public Function Boxes_SetEncryptGroup(ByVal MacNum As String, ByVal EncryptGroup As String) As Boolean
        Dim CmdText As String
        Dim FieldChanged As Boolean = False
        Try
            CmdText = "UPDATE BOXES SET EncryptGroup='" & FixString(EncryptGroup) & "' WHERE (MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(CmdText) = 1 Then
                FieldChanged = True
            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
        Return FieldChanged

    End Function

    ''' <summary>
    ''' Writes all factory columns in a single UPDATE, keyed by FactoryVals.MacNum.
    ''' </summary>
    Public Function Boxes_SetFactoryInfo(ByVal FactoryVals As dbFactory) As Boolean
        Dim RecsChanged As Boolean = False
        Dim CmdText As String
        Try
            CmdText = "UPDATE BOXES SET Model='" & FixString(FactoryVals.Model) & "', " & _
              "Channels=" & FactoryVals.Channels & ", " & _
              "Inputs=" & FactoryVals.Inputs & ", " & _
              "Relays=" & FactoryVals.Relays & ", " & _
              "Flashers=" & FactoryVals.Flashers & ", " & _
              "InputChannels=" & FactoryVals.InputChannels & ", " & _
              "InputConfig=" & FactoryVals.InputConfig & ", " & _
              "VirtRelays=" & FactoryVals.VirtRelays & ", " & _
              "AuxInputs=" & FactoryVals.AuxInputs & ", " & _
              "FirmwareTag='" & FixString(FactoryVals.FirmwareTag) & "', " & _
              "SerialPorts=" & FactoryVals.SerialPorts

            ' PlatformRev and PlatformTag are added only when non-blank. A blank value leaves the
            ' stored column unchanged rather than overwriting it.
            If Not String.IsNullOrWhiteSpace(FactoryVals.PlatformRev) Then
                CmdText = CmdText & ", PlatformRev='" & FixString(FactoryVals.PlatformRev) & "'"
            End If
            If Not String.IsNullOrWhiteSpace(FactoryVals.PlatformTag) Then
                CmdText = CmdText & ", PlatformTag='" & FixString(FactoryVals.PlatformTag) & "'"
            End If

            ' The WHERE clause must come last because the optional columns above extend the SET
            ' list.
            CmdText = CmdText & " WHERE (MacNum='" & FixString(FactoryVals.MacNum) & "')"

            If PerformCommand(CmdText) = 1 Then
                RecsChanged = True
            End If
            Return RecsChanged
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return RecsChanged
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other setters, the value comes first and MacNum second, so callers must keep this
    ''' order.
    ''' </summary>
    Public Function Boxes_SetFirmSuggest(ByVal FirmSuggest As Boolean, ByVal MacNum As String) As Boolean
        Dim CmdText As String
        Dim RecsChanged As Boolean = False
        Try
            CmdText = "UPDATE BOXES SET FirmSuggest=" & FixBool(FirmSuggest) & _
              " WHERE (MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(CmdText) = 1 Then
                RecsChanged = True
            End If
            Return RecsChanged
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return RecsChanged
        End Try
    End Function

    ''' <summary>
    ''' Replaces only FirmwareTag. Boxes_SetFactoryInfo also writes this column along with the other
    ''' factory values.
    ''' </summary>
    Public Function Boxes_SetFirmwareTag(ByVal MacNum As String, ByVal FirmwareTag As String) As Boolean
        Dim CmdText As String
        Dim RecsChanged As Boolean = False
        Try
            CmdText = "UPDATE BOXES SET FirmwareTag='" & FixString(FirmwareTag) & "'" & _
                      " WHERE (MacNum='" & FixString(MacNum) & "')"

            If PerformCommand(CmdText) = 1 Then
                RecsChanged = True
            End If
            Return RecsChanged

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return RecsChanged
        End Try
    End Function

    ''' <summary>
    ''' True only when exactly one row matches MacNum.
    ''' </summary>
    Public Function Boxes_SetHasDefaultGroup(ByVal MacNum As String, ByVal HasDefaultGroup As Boolean) As Boolean
        Dim CmdText As String
        Dim FieldChanged As Boolean = False
        Try
            CmdText = "UPDATE BOXES SET HasDefaultGroup=" & FixBool(HasDefaultGroup) & _
               " WHERE (MacNum='" & FixString(MacNum) & "')"

            If PerformCommand(CmdText) = 1 Then
                FieldChanged = True
            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
        Return FieldChanged

    End Function

    ''' <summary>
    ''' Clears the box's update, reset, security and recovery flags, sets ScanState 10, and then
    ''' removes the box's device data through Devices_RemoveBoxData. Returns True only when both
    ''' steps succeed. The BOXES update is not undone if the removal fails.
    ''' </summary>
    Public Function Boxes_SetIgnored(ByVal MacNum As String) As Boolean
        Dim RecsChanged As Boolean = False
        Try
            Dim CmdText As String = "UPDATE BOXES SET UpdateRequired=" & FixBool(False) & _
              ", WasReplaced=" & FixBool(False) & _
              ", ResetRequired=" & FixBool(False) & _
              ", FirmSuggest=" & FixBool(False) & _
              ", UseDefaults=" & FixBool(False) & _
              ", UseSecure=" & FixBool(False) & _
              ", AskedUnsecure=" & FixBool(False) & _
              ", ScanState=10" & _
                  ", WasRecovered=" & FixBool(False) & _
                  ", HasDefaultGroup=" & FixBool(False) & _
              " WHERE MacNum='" & FixString(MacNum) & "'"
            ' The removal runs only when the update found a row, so an unknown MacNum removes
            ' nothing and returns False.
            If PerformCommand(CmdText) > 0 Then
                If Devices_RemoveBoxData(MacNum, True) Then
                    RecsChanged = True
                End If
            End If
            Return RecsChanged

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return RecsChanged

        End Try
    End Function

    ''' <summary>
    ''' Stores the input configuration value for one box, the same column that Boxes_SetFactoryInfo
    ''' writes.
    ''' </summary>
    Public Function Boxes_SetInputConfig(ByVal MacNum As String, ByVal InputConfig As Integer) As Boolean
        Dim RecsChanged As Boolean = False
        Dim CmdText As String
        Try
            CmdText = "UPDATE BOXES SET InputConfig=" & InputConfig & _
               " WHERE (MacNum='" & FixString(MacNum) & "')"

            If PerformCommand(CmdText) = 1 Then
                RecsChanged = True
            End If
            Return RecsChanged
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return RecsChanged
        End Try
    End Function

    ''' <summary>
    ''' The update time is stored as the string given, with no parsing or formatting here.
    ''' </summary>
    Public Function Boxes_SetLastUpdate(ByVal MacNum As String, ByVal LastUpdateName As String, ByVal LastUpdateTime As String) As Boolean
        Dim CmdText As String
        Dim RecsChanged As Boolean = False

        Try
            CmdText = "UPDATE BOXES SET lastupdatename='" & FixString(LastUpdateName) & "', " & _
                       "lastupdatetime='" & FixString(LastUpdateTime) & "'" & _
                       " WHERE (MacNum='" & FixString(MacNum) & "')"

            If PerformCommand(CmdText) = 1 Then
                RecsChanged = True
            End If
            Return RecsChanged

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return RecsChanged

        End Try
    End Function

    ''' <summary>
    ''' Stores the model text for one box. True only when exactly one row matches.
    ''' </summary>
    Public Function Boxes_SetModel(ByVal MacNum As String, ByVal Model As String) As Boolean
        Dim RecsChanged As Boolean = False
        Dim CmdText As String
        Try
            CmdText = "UPDATE BOXES SET Model='" & FixString(Model) & "' " & _
               "WHERE (MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(CmdText) = 1 Then
                RecsChanged = True
            End If
            Return RecsChanged
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return RecsChanged
        End Try
    End Function

    ''' <summary>
    ''' Renames only the BOXES row. Boxes_SetNameWithSynch calls this and then updates the related
    ''' tables.
    ''' </summary>
    Public Function Boxes_SetName(ByVal MacNum As String, ByVal BoxName As String) As Boolean
        Dim CmdText As String
        Dim RecsChanged As Boolean = False

        Try
            CmdText = "UPDATE BOXES SET BoxName='" & FixString(BoxName) & "' WHERE (MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(CmdText) = 1 Then
                RecsChanged = True
            End If
            Return RecsChanged

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return RecsChanged

        End Try
    End Function

    ''' <summary>
    ''' Copies HostName into BoxName inside the database. The "&lt;&gt;" test skips rows that
    ''' already match, so RecsChanged reports only a real change. Returns True unless an exception
    ''' occurs.
    ''' </summary>
    Public Function Boxes_SetNameToHostName(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            Dim CmdText As String
            RecsChanged = False

            CmdText = "UPDATE BOXES SET BoxName=HostName WHERE (MacNum='" & FixString(MacNum) & "') AND (BoxName <> HostName)"
            If PerformCommand(CmdText) > 0 Then
                RecsChanged = True
            End If

            Return True

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Both names are written together in one statement. True only when exactly one row matches.
    ''' </summary>
    Public Function Boxes_SetHostNames(ByVal MacNum As String, ByVal HostName As String, ByVal DomainName As String) As Boolean

        Dim CmdText As String
        Dim RecsChanged As Boolean = False

        Try
            CmdText = "UPDATE BOXES SET HostName='" & FixString(HostName) & "', DomainName='" & FixString(DomainName) & "' WHERE (MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(CmdText) = 1 Then
                RecsChanged = True
            End If

            Return RecsChanged

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return RecsChanged

        End Try

    End Function

    ''' <summary>
    ''' Returns False if the box is missing, a step fails or an exception occurs. The three ByRef
    ''' flags report which lists actually changed, and all start False.
    ''' </summary>
    Public Function Boxes_SetNameWithSynch(ByVal MacNum As String, ByVal BoxName As String, ByRef BoxListChanged As Boolean, ByRef CodeListChanged As Boolean, ByRef SIPListChanged As Boolean) As Boolean
        Try
            Dim AnsVal As Boolean = True
            Dim CmdText As String
            BoxListChanged = False
            CodeListChanged = False
            SIPListChanged = False

            ' Reads only the columns needed for the rename and the feature checks. No matching row
            ' gives False.
            CmdText = "SELECT MacNum, DevType, Channels, SoftwareMajor, SoftwareMinor, SoftwareBuild, BoxName FROM BOXES WHERE (MacNum='" & FixString(MacNum) & "')"
            Using TempTable As DataTable = FillDataTable("BOXES", CmdText)
                If TempTable.Rows.Count = 0 Then
                    AnsVal = False
                Else
                    Dim TempRec As DataRow = TempTable.Rows(0)
                    Dim OrigName As String = TempRec.Item("BoxName")
                    Dim DevType As Integer = TempRec.Item("DevType")
                    Dim NumChannels As Integer = TempRec.Item("Channels")
                    Dim TempVers As Version = Boxes_BuildSoftVers(TempRec)
                    Dim DevSet As FeatureSet = Nothing

                    ' When the new name equals the stored one, nothing is written and the method
                    ' returns True with all flags still False.
                    If StrComp(BoxName, OrigName) <> 0 Then
                        If Not Boxes_SetName(MacNum, BoxName) Then
                            AnsVal = False
                        Else
                            ' A failed box list update sets AnsVal False but does not stop the
                            ' work. The SECUREBOXES update still runs, while the later "If AnsVal"
                            ' checks then skip the channel and SIP description sync.
                            If Not BoxList_UpdateName(MacNum, BoxName, BoxListChanged) Then
                                AnsVal = False
                            End If

                            ' The result is ignored, so a box with no SECUREBOXES row is not
                            ' treated as a failure.
                            CmdText = "UPDATE SECUREBOXES SET BoxName='" & FixString(BoxName) & "' WHERE (MacNum='" & FixString(MacNum) & "')"
                            PerformCommand(CmdText)
                            ' This feature list is built once and reused by both
                            ' Features_GetDeviceSet calls below.
                            Dim FeatureList As List(Of FeatureTypes) = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.ChHost)
                            FeatureList.Add(FeatureTypes.ChannelHost)
                            ' The single channel description follows the box name only for
                            ' one-channel devices whose type and software version have
                            ' SeparateHost.
                            If Me.DEVINFO(DevType).SeparateHost.HasFeature(TempVers) AndAlso (NumChannels = 1) Then
                                Dim NewCID As Boolean = False
                                ' AllowChannelCID is asked first with no feature set. Only if it
                                ' answers False is the device's feature set loaded and the
                                ' question asked again, and the loaded DevSet is then kept for the
                                ' SIP step.
                                If Me.DEVINFO(DevType).AllowChannelCID(DevSet, TempVers) Then NewCID = True
                                If (Not NewCID) And (DevSet Is Nothing) Then
                                    If Not Features_GetDeviceSet(DevSet, MacNum, FeatureList, False) Then
                                        AnsVal = False
                                    Else
                                        NewCID = Me.DEVINFO(DevType).AllowChannelCID(DevSet, TempVers)
                                    End If
                                End If

                                If AnsVal Then
                                    ' The device type's ChannelDescLen is passed to
                                    ' Channels_SynchSingleDesc together with the old name, so the
                                    ' channel description can be matched and replaced.
                                    Dim LongDesc As Integer = Me.DEVINFO(DevType).ChannelDescLen
                                    If Not Channels_SynchSingleDesc(MacNum, BoxName, OrigName, LongDesc, NewCID, CodeListChanged) Then
                                        AnsVal = False
                                    End If
                                End If
                            End If

                            ' SIP sync needs both SeparateHost and SIPSettings for this version.
                            ' It reuses DevSet if the channel step already loaded it, and loads it
                            ' otherwise.
                            If Me.DEVINFO(DevType).SeparateHost.HasFeature(TempVers) AndAlso Me.DEVINFO(DevType).SIPSettings.HasFeature(TempVers) Then
                                If (DevSet Is Nothing) AndAlso (Not Features_GetDeviceSet(DevSet, MacNum, FeatureList, False)) Then
                                    AnsVal = False
                                End If
                                ' Only a device with exactly one SIP channel, as GetNumSIPChannels
                                ' computes from type, feature set, version and channel count, has
                                ' its SIP description renamed.
                                If AnsVal AndAlso (Me.DEVINFO.GetNumSIPChannels(DevType, DevSet, TempVers, NumChannels) = 1) Then
                                    Dim NewSIPCID As Boolean = False
                                    ' Caller ID is used only when the SIP level is Connect and the
                                    ' version supports SIPCallerID.
                                    If (Me.DEVINFO(DevType).SIPLevel = SIPLevels.Connect) AndAlso Me.DEVINFO(DevType).SIPCallerID.HasFeature(TempVers) Then NewSIPCID = True
                                    If Not SIPChannels_SynchSingleDesc(MacNum, BoxName, OrigName, NewSIPCID, SIPListChanged) Then
                                        AnsVal = False
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If
            End Using
            Return AnsVal
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stores the auxiliary input count for one box. True only when exactly one row matches.
    ''' </summary>
    Public Function Boxes_SetNumAuxInputs(ByVal MacNum As String, ByVal NumAuxInputs As Integer) As Boolean
        Dim CmdText As String
        Dim RecsChanged As Boolean = False
        Try
            CmdText = "UPDATE BOXES SET AuxInputs=" & NumAuxInputs & " WHERE " & _
                "(MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(CmdText) = 1 Then
                RecsChanged = True
            End If
            Return RecsChanged
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return RecsChanged
        End Try
    End Function

    ''' <summary>
    ''' Stores the input channel count for one box. True only when exactly one row matches.
    ''' </summary>
    Public Function Boxes_SetNumInputChannels(ByVal MacNum As String, ByVal NumInputChannels As Integer) As Boolean
        Dim CmdText As String
        Dim RecsChanged As Boolean = False
        Try
            CmdText = "UPDATE BOXES SET InputChannels=" & NumInputChannels & " WHERE " & _
              "(MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(CmdText) = 1 Then
                RecsChanged = True
            End If
            Return RecsChanged
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return RecsChanged
        End Try
    End Function

    ''' <summary>
    ''' Stores the input count for one box. True only when exactly one row matches.
    ''' </summary>
    Public Function Boxes_SetNumInputs(ByVal MacNum As String, ByVal NumInputs As Integer) As Boolean
        Dim CmdText As String
        Dim RecsChanged As Boolean = False
        Try
            CmdText = "UPDATE BOXES SET Inputs=" & NumInputs & " WHERE " & _
              "(MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(CmdText) = 1 Then
                RecsChanged = True
            End If
            Return RecsChanged
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return RecsChanged
        End Try
    End Function

#End Region

End Class
