Option Explicit On
Option Strict On

Imports System.Data.Common
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
    Inherits AccessHost

    ' Protected members --------------------------------------------------------------------------------

#Region "Box http Methods"
#Region "Secure Boxes"

    ''' <summary>
    ''' Set update required status for Secure Devices where UpdateRequired is false and
    ''' Current Secure Stamp does not match newly imported secure stamp
    ''' </summary>
    ''' <returns>True if no errors, false if we catch and error and rollback the transaction</returns>
    Public Function Boxes_SetUpdateRequiredForSecureStamp() As Boolean
        ' Same as the overload below, but the list of flagged MACs is discarded.
        Try
            Dim MacList As List(Of String) = Nothing
            Return Boxes_SetUpdateRequiredForSecureStamp(MacList)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return (False)
    End Function

    ''' <summary>
    ''' Set update required status for Secure Devices where UpdateRequired is false and
    ''' Current Secure Stamp does not match newly imported secure stamp
    ''' </summary>
    ''' <returns>True if no errors, false if we catch and error and rollback the transaction</returns>
    Public Function Boxes_SetUpdateRequiredForSecureStamp(ByRef MacList As List(Of String)) As Boolean
        Try
            Dim Success As Boolean = True
            ' The list is always replaced, so anything the caller passed in is dropped. On success
            ' it holds the MACs flagged in this run, in MacNum order.
            MacList = New List(Of String)

            ' the first step is to get the Secure Devices where UpdateRequired is false and
            ' Current Secure Stamp does not match newly imported secure stamp
            Dim UseSec As Boolean
            If (Not SecureSystem_GetUseSecurity(UseSec)) Then
                Return False
            End If

            ' Security being off is not an error: this returns True with an empty list.
            If (UseSec = False) Then
                ' no need to continue at all
                Return Success
            End If

            ' build the update state condition
            Dim SqlMain As String = StateConds_Build("B", StateConditionTypes.AllStatesButNotInitialized)
            ' An empty condition means it could not be built, so nothing is queried.
            If (SqlMain.Length = 0) Then
                Return False
            End If

            Dim SqlText As String
            ' Boxes already flagged are left out, and an empty imported stamp never counts as a
            ' change. MacNum is selected because the command builder needs the key column to build
            ' the UPDATE.
            SqlText = "SELECT B.MacNum, B.DevType, B.SoftwareMajor, B.SoftwareMinor, B.SoftwareBuild, B.UpdateRequired " _
                    & "FROM BOXES AS B INNER JOIN SECUREBOXES AS S ON B.MacNum=S.MacNum " _
                    & "WHERE " & SqlMain _
                    & " AND " & BoolCond("B.UpdateRequired", False) _
                    & " AND (S.SecureStamp <> '') AND (B.SecureStamp <> S.SecureStamp) ORDER BY B.MacNum"

            Using dtbl As New DataTable("BOXES")
                ' get primary table
                Using da As DbDataAdapter = GetDbDataAdapter(SqlText)
                    ' fillschema gets the schema INCLUDING keys which are marked and primary key
                    da.FillSchema(dtbl, SchemaType.Source)
                    da.Fill(dtbl)

                    If (dtbl.Rows.Count > 0) Then

                        ' mark them for Update
                        For Each drow As DataRow In dtbl.Rows
                            Dim MacNum As String = CStr(drow("MacNum"))
                            drow("UpdateRequired") = True
                            MacList.Add(MacNum)
                        Next

                        If (MacList.Count > 0) Then

                            Using Bd As DbCommandBuilder = GetDbCommandBuilder(da)
                                da.UpdateCommand = Bd.GetUpdateCommand()

                                ' save the new data
                                PerformUpdate(da, dtbl)
                            End Using

                        End If
                    End If
                End Using    ' da
            End Using    ' dtbl
            Return (Success)
        Catch ex As Exception
            ' On failure the caller gets an empty list, even if some MACs were collected before
            ' the error.
            If (MacList IsNot Nothing) Then
                MacList.Clear()
            End If
            Trace.WriteLine(ex.ToString())
        End Try
        Return (False)
    End Function

    ' new update required due to change of firmware
    ' ispns 9.00b8 boxes mac change
    ' 1 - we purposely ignore the boxgroup setting as this may not exist on the User UI
    ' 2 - if running firmware changes then clear update required - otherwise we would have to set
    '     m_UpdateRequired.Direction=0 in the BoxConfigType
    Public Function Boxes_SetUpdateRequiredForStaticCache(ByVal ChangedCodes As HashSet(Of String)) As Boolean
        Try
            Dim Success As Boolean = True

            ' Nothing or an empty set changes nothing and returns True.
            If (ChangedCodes IsNot Nothing AndAlso ChangedCodes.Count > 0) Then
                ' we ONLY care if something has mapping from a code otherwise 
                ' changes to this code have occurred - in this case we just let
                ' nature take its course as we are not updating static data

                ' we will be updating firmware which is stored in the boxes table
                ' so, to avoid unnecessary updates we will only perform this
                ' if we find at least one - lets start with the easy one - Dev Conditions
                ' exclude any iphones using default of FALSE
                If Not Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.StaticCache) Then
                    ' A failure here does not stop the method. It makes it return False and skips
                    ' the code map steps below, but the temp tables are still created and filled.
                    Success = False
                End If

                ' see if there are ANY WE CARE ABOUT
                Dim Bc As New BoxConditions
                Bc.UseUpdateRequired = True
                Bc.UpdateRequired = False
                Bc.DevCondition = DevConditionTypes.StaticCache
                Bc.StateCondition = StateConditionTypes.AllStatesButNotInitialized
                ' The temp tables are built only when at least one box still needs this. Otherwise
                ' the method returns True without touching the tables.
                If (Boxes_ExistForConditions(Bc)) Then

                    Using cmd As DbCommand = GetDbCommand()

                        ' first create the temp tables
                        Dim Cmdtext As String
                        ' SQLite TEMP tables last as long as the connection, so they may already
                        ' exist from an earlier call. IF NOT EXISTS plus the DELETEs below start
                        ' each run with empty tables.
                        Cmdtext = "CREATE TEMP TABLE IF NOT EXISTS TEMPCODES (DialCode VARCHAR(15) NOT NULL, PRIMARY KEY(DialCode))"
                        cmd.CommandText = Cmdtext
                        Dim cmdChange As DbCommand = cmd
                        Dim num As Integer = PerformCommand(cmdChange)

                        ' NOCASE makes the MAC match in the EXISTS below case-insensitive.
                        Cmdtext = "CREATE TEMP TABLE IF NOT EXISTS TEMPMACS (MacNum VARCHAR(20) NOT NULL COLLATE NOCASE, PRIMARY KEY(MacNum))"
                        cmd.CommandText = Cmdtext
                        cmdChange = cmd
                        num = PerformCommand(cmdChange)

                        ' clear them
                        Cmdtext = "DELETE FROM TEMPCODES"
                        cmd.CommandText = Cmdtext
                        cmdChange = cmd
                        num = PerformCommand(cmdChange)

                        Cmdtext = "DELETE FROM TEMPMACS"
                        cmd.CommandText = Cmdtext
                        cmdChange = cmd
                        num = PerformCommand(cmdChange)

                        ' first set up the codes temp table
                        Cmdtext = "INSERT INTO TEMPCODES ([DialCode]) VALUES (?)"
                        cmd.CommandText = Cmdtext
                        For Each C As String In ChangedCodes
                            ' Blank codes are skipped. Any insert that does not add exactly one
                            ' row stops the loop and fails the run.
                            If (Not String.IsNullOrWhiteSpace(C)) Then
                                cmd.Parameters.Clear()
                                cmd.Parameters.Add(GetDbParameter("@DialCode", C))
                                cmdChange = cmd
                                num = PerformCommand(cmdChange)
                                If (num <> 1) Then
                                    Success = False
                                    Exit For
                                End If
                            End If
                        Next

                        ' Clear the parameters so the later statements run with none attached.
                        cmd.Parameters.Clear()

                        ' now we can process the tables
                        If (Success) Then

                            ' set up the macs temp table
                            Dim Sqltext As String = Channels_GetCodeMapSQL()
                            ' DISTINCT is required because MacNum is the primary key of TEMPMACS.
                            ' Without it, a MAC mapped to two changed codes would make this insert
                            ' fail.
                            Cmdtext = "INSERT INTO TEMPMACS SELECT DISTINCT MC.MacNum " _
                                & "FROM " & Sqltext & " AS MC " _
                                & "WHERE (EXISTS (SELECT * FROM TEMPCODES AS TC WHERE (TC.DialCode=MC.MappedCode)))"
                            cmd.CommandText = Cmdtext
                            cmdChange = cmd
                            num = PerformCommand(cmdChange)
                        End If

                        ' num is the row count of the TEMPMACS insert, so the UPDATE runs only
                        ' when at least one MAC maps to a changed code. If any earlier step
                        ' failed, Success is false and this block is skipped.
                        If (Success And num > 0) Then
                            ' we care if something is mapped - so we update firmware UpdateRequired for
                            ' devices not primary with a status of AllStatesButNotInitialized
                            ' this is now similar - delete from boxes table if no state
                            ' and they match the dev type and that have an update device type

                            ' build the update device type
                            Dim SqlDev As String
                            SqlDev = DevConds_Build(New DevConditionParams(DevConditionTypes.StaticCache))

                            Dim SqlState As String = StateConds_Build(StateConditionTypes.AllStatesButNotInitialized)
                            If (SqlDev.Length = 0 Or SqlState.Length = 0) Then
                                Return False
                            End If

                            ' note: we do NOT set firmware number - the import does that
                            ' here we want to set and flag to true the update required flag
                            Cmdtext = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) _
                                & " WHERE " _
                                & BoolCond("UpdateRequired", False) _
                                & " AND " & SqlState _
                                & " AND " & SqlDev _
                                & " AND (EXISTS (SELECT * FROM TEMPMACS AS TM WHERE (TM.MacNum=BOXES.MacNum) OR (TM.MacNum='00-00-00-00-00-00')))"

                            cmd.CommandText = Cmdtext
                            cmdChange = cmd
                            num = PerformCommand(cmdChange)
                        End If
                    End Using
                End If
            End If

            Return (Success)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return (False)
    End Function

    Public Function Boxes_SyncFirmSuggest() As Boolean
        ' Sets FirmSuggest for each in-scope box. Example: a device whose firmware lacks
        ' AllowChannelSizeExt, with large data found by the size 4 check, takes FeaturePossible()
        ' of that device type.
        Try
            Dim Success As Boolean = True

            Dim Sqltext As String

            Dim Changes As Boolean = False
            ' Each large data check runs at most once per call, once for size 4 and once for size
            ' 8, and all devices share its result. A failed check is not retried: LogError blocks
            ' it, and those devices keep their stored FirmSuggest.
            Dim LogError1 As Boolean = False
            Dim LogError2 As Boolean = False
            Dim Checked1 As Boolean = False
            Dim Checked2 As Boolean = False
            Dim LargeData1 As Boolean = False
            Dim LargeData2 As Boolean = False

            ' first set all devices to false that are not part of the current device scope

            ' ispn 8.00b16
            ' update not able to handle 2.1 to 3.0 now 
            Sqltext = "UPDATE BOXES SET FirmSuggest=" & FixBool(False) _
                & " WHERE (ScanState <> 4)" _
                & " OR (MacNum LIKE 'FF-FF-FF%')"
            ' Boxes out of scope (ScanState other than 4, or a MAC starting FF-FF-FF) are cleared
            ' here, because the SELECT below only reads and rewrites the rest.
            PerformCommand(Sqltext)

            ' now get the data we need to process
            ' ispn 8.00b16
            ' part 1
            ' update not able to handle 2.1 to 3.0 now 
            Sqltext = "SELECT MacNum, DevType, SoftwareMajor, SoftwareMinor, SoftwareBuild, FirmSuggest " _
                    & "FROM BOXES " _
                    & "WHERE (ScanState=4) " _
                    & "AND (MacNum NOT LIKE 'FF-FF-FF%')"

            Using dtbl As New DataTable("BOXES")
                ' get primary table
                Using da As DbDataAdapter = GetDbDataAdapter(Sqltext)
                    ' fillschema gets the schema INCLUDING keys which are marked and primary key
                    da.FillSchema(dtbl, SchemaType.Source)
                    da.Fill(dtbl)

                    If (dtbl.Rows.Count > 0) Then

                        ' if we have any then we need current scan scope configuration
                        ScopeItems_GetNumItems()

                        ' now cycle through the devices and start updating FirmSuggest - only mark those we care about
                        For Each drow As DataRow In dtbl.Rows
                            ' FirmSuggest starts False, so the test below always passes. A device
                            ' whose firmware has both AllowChannelSizeExt and AllowChannelSizeMax
                            ' ends with False.
                            Dim FirmSuggest As Boolean = False
                            Dim DevType As Integer = CInt(drow("DevType"))
                            Dim CurrValue As Boolean = CBool(drow("FirmSuggest"))


                            ' get the version object
                            Dim VersObj As Version = Boxes_BuildSoftVers(drow)

                            If (Not FirmSuggest) Then
                                ' persistent error handling
                                If (Not DEVINFO(DevType).AllowChannelSizeExt.HasFeature(VersObj)) Then
                                    ' not extended so 10 
                                    ' error processing
                                    If (Not LogError1 And Not Checked1) Then
                                        ' only check if we have not logged an error
                                        Checked1 = Devices_CheckForLargeChannelData(4, LargeData1)
                                        If (Not Checked1) Then
                                            Success = False
                                            LogError1 = True
                                        End If
                                    End If

                                    If (LargeData1) Then
                                        ' possible large data
                                        ' so defer to code
                                        FirmSuggest = DEVINFO(DevType).AllowChannelSizeExt.FeaturePossible()
                                    Else
                                        ' no large data
                                        If (Checked1) Then
                                            FirmSuggest = False         ' not in scan scope - no large data - leave as it is
                                        Else
                                            ' The check failed, so the stored value is kept rather
                                            ' than guessed.
                                            FirmSuggest = CurrValue
                                        End If
                                    End If
                                Else
                                    ' is extended so test for Max
                                    If (Not DEVINFO(DevType).AllowChannelSizeMax.HasFeature(VersObj)) Then
                                        ' persistent error handling
                                        If (Not LogError2 And Not Checked2) Then
                                            ' only check if we have not logged an error
                                            Checked2 = Devices_CheckForLargeChannelData(8, LargeData2)
                                            If (Not Checked2) Then
                                                Success = False
                                                LogError2 = True
                                            End If
                                        End If

                                        If (LargeData2) Then
                                            ' not extended so 16 
                                            ' check code
                                            FirmSuggest = DEVINFO(DevType).AllowChannelSizeMax.FeaturePossible()
                                        Else
                                            ' no large data
                                            If (Checked2) Then
                                                FirmSuggest = False         ' not in scan scope - no large data - leave as it is
                                            Else
                                                FirmSuggest = CurrValue
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            ' Only rows whose value differs are changed, so the adapter update
                            ' runs only when Changes is set.
                            If (FirmSuggest <> CurrValue) Then
                                drow("FirmSuggest") = FirmSuggest
                                Changes = True
                            End If
                        Next

                        If (Changes) Then

                            ' save
                            Using Bd As DbCommandBuilder = GetDbCommandBuilder(da)
                                da.UpdateCommand = Bd.GetUpdateCommand()
                                PerformUpdate(da, dtbl)
                            End Using  ' Bd
                        End If

                    End If

                End Using   ' da
            End Using   ' dtbl

            Return (Success)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return (False)
    End Function

    Public Function Boxes_SyncOneWayGlobal(ByVal MacNum As String, ByVal DevType As Integer, ByVal VersObj As Version) As Boolean
        Try
            ' Returns True only when Boxes_SetOneWayGlobal succeeds. InSync is not read here.
            Dim Success As Boolean = False

            Dim OWMode As OneWayModes = DEVINFO(DevType).OneWayMode

            ' strategy: from general knowledge we know that for "ReadWrite" devices all one way flags exclusive
            ' and separate. For "ReadOnly" devices one way flags may not exist at all. They will never except for
            ' one way recording exist at the same time and they may be combined. So we will sync based on ReadWrite
            ' or ReadOnly device threatment. For OneWayRecord channel flags we can always leverage the existence of the
            ' flag in a ReadOnly device as that does not exist in ReadWrite. That is why new devices will have a flag
            ' defined in EventProc Multi defines for ReadOnly Devices.

            ' so here we will test (see flag above for our knowlegde) and set the flag as required - if there is no more need for a flag then 
            ' it will be set to false
            Dim NewFlag As Boolean = False
            ' NewFlag stays False for Unknown and for ReadWrite devices without one-way global
            ' support, so their flag is cleared.
            Select Case OWMode
                Case OneWayModes.Unknown
                    ' do nothing - nothing much we can sync with
                    ' note this can never occur for a device other than 140
                    ' but writing it like this will keep us out of trouble later on
                Case OneWayModes.ReadWrite
                    If (DEVINFO.SupportsOneWayGlobal(DevType, VersObj)) Then
                        ' iphone
                        ' only need a flag if we are in default
                        NewFlag = Channels_AnyOneWayFlags(MacNum)

                    Else
                        ' oldstyle - not much we can do here
                    End If
                Case OneWayModes.ReadOnly
                    ' always set oneway flags for ReadOnly devices
                    ' they must be true in order for the device to work correctly
                    NewFlag = True
            End Select


            ' set it - note this does NOT touch UpdateRequired Flag - we just want to sync
            Dim InSync = False
            If (Boxes_SetOneWayGlobal(MacNum, NewFlag, InSync)) Then
                Success = True
            End If

            Return (Success)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return (False)
    End Function

    ''' <summary>
    ''' Test if there are boxes regardless of device type in InUpload, ImportReady, Upload or Import Completed Status
    ''' </summary>
    ''' <returns>True if there are boxes meeting these requirements and no error has occured, false otherwise</returns>
    ''' <remarks></remarks>
    Public Function Boxes_ValidPasswordsUsed(ByVal MustBeVerified As Boolean) As Boolean
        Try
            Dim Found As Boolean = False
            Dim State As Integer

            ' Checks StateLoaded, StateVersOK, StateFirmOld and StateGotFiles in that order and
            ' stops at the first state that has boxes. Only StateLoaded honours MustBeVerified; the
            ' others always count verified boxes only.
            For Idx As Integer = 1 To 4

                Dim Count As Integer
                Dim Verified As Boolean = False
                Select Case Idx
                    Case 1
                        State = ScanStates.StateLoaded
                        Verified = MustBeVerified
                    Case 2
                        State = ScanStates.StateVersOK
                        Verified = True
                    Case 3
                        State = ScanStates.StateFirmOld
                        Verified = True
                    Case 4
                        State = ScanStates.StateGotFiles
                        Verified = True
                End Select

                If (Verified) Then
                    Count = Boxes_GetNumState(State, True)
                Else
                    Count = Boxes_GetNumState(State)
                End If

                If (Count > 0) Then
                    Found = True
                    Exit For
                End If

            Next

            ' False means either no boxes are in these states or an exception occurred. The caller
            ' cannot tell which.
            Return (Found)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return (False)
    End Function

#End Region

#End Region

End Class
