' Reads and writes device ("box") records in the BOXES table for a data-access class that extends
' AccessHost, and wraps the base connect and disconnect calls so they can also set or clear a
' tool-active flag. Rows come back into dbBox objects through Boxes_GetRowValues. New boxes go in
' through a single SQL INSERT (Boxes_Add), or a list of boxes is merged through a DataAdapter
' keyed on the MAC (Boxes_AddEdit). The Any/Can queries count matching rows against state
' conditions built by StateConds_Build. Almost every public method catches its own exceptions,
' writes them to Trace and reports failure as a False result instead of throwing.
Option Strict On
Option Explicit On

Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.DeviceEnumFuncs
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports System.Data
Imports System.Collections.Generic

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Variables"

    ''' <summary>
    ''' Stays False unless the four-argument constructor below supplies a value.
    ''' </summary>
    Public Property [AllowSecurity] As [Boolean] = False

#End Region

#Region "New - no real processing here"

    ' New
    Public Sub New(DBPath As [String], DBPasswd As [String], ByRef Device_Info As DeviceInfo)
        ' The path and password go straight to the base class; the device info reference is kept
        ' in DEVINFO for other members of the class to use.
        MyBase.New(DBPath, DBPasswd)
        DEVINFO = Device_Info
    End Sub

    ''' <summary>
    ''' Same as the first constructor, with the extra step of recording the caller's security flag
    ''' in AllowSecurity.
    ''' </summary>
    Public Sub New(DBPath As [String], DBPasswd As [String], ByRef Device_Info As DeviceInfo, Security_Flag As [Boolean])
        MyBase.New(DBPath, DBPasswd)
        DEVINFO = Device_Info
        Me.AllowSecurity = Security_Flag
    End Sub

#End Region

    ''' <summary>
    ''' The result comes only from the parameterless Connect; the tool-active flag is written only
    ''' when that call succeeded and SetActive is True, and its own result is ignored. If
    ''' DBInfo_SetToolActive throws after a successful connect, bSuccess is already True, so the
    ''' caller still gets True.
    ''' </summary>
    Public Overloads Function Connect(SetActive As [Boolean]) As [Boolean]
        Dim bSuccess As [Boolean] = False
        Try
            'Make the call
            bSuccess = Me.Connect()
            'See if we need to set active
            If bSuccess And SetActive Then
                'Set, ignore any errors
                Me.DBInfo_SetToolActive(True)
            End If
        Catch ex As System.Exception
            ' Exceptions are logged and swallowed, so callers see only the Boolean result.
            Trace.WriteLine(ex.ToString())
        End Try
        Return bSuccess
    End Function

    ''' <summary>
    ''' The active flag is cleared only while still connected, because clearing it needs the
    ''' database. The real Disconnect sits in Finally, so it runs even when clearing the flag
    ''' throws, and the return value reflects only that disconnect.
    ''' </summary>
    Public Overloads Function Disconnect(ClearActive As [Boolean]) As [Boolean]
        Dim bSuccess As [Boolean] = False

        Try
            'Check if we need to clear active
            If ClearActive AndAlso Me.IsConnected() Then
                'Clear, ignore any errors
                Me.DBInfo_SetToolActive(False)
            End If

        Catch ex As System.Exception
            ' A failure to clear the flag is logged but does not stop the disconnect in Finally.
            Trace.WriteLine(ex.ToString())
        Finally
            ' Make the call
            bSuccess = Me.Disconnect()
        End Try

        Return bSuccess
    End Function

#Region "Boxes/BoxFirmware"

    'Get the software version from the passed row
    Private Function Boxes_BuildSoftVers(ByRef dbRow As DataRow) As Version
        'Get the three parts
        Dim iMaj As Integer = CInt(dbRow("SoftwareMajor"))
        Dim iMin As Integer = CInt(dbRow("SoftwareMinor"))
        Dim iBuild As Integer = CInt(dbRow("SoftwareBuild"))

        ' Each part goes through CInt, so a DBNull in any of the three columns throws
        ' InvalidCastException before VersFuncs.BuildVersion is reached; this helper has no catch
        ' of its own.
        Return VersFuncs.BuildVersion(iMaj, iMin, iBuild)
    End Function

    ''' <summary>
    ''' Copies every BOXES column of the row onto the caller's dbBox, converting with CStr, CInt and
    ''' CBool. It returns False when either argument is Nothing or when any conversion throws, for
    ''' example on a DBNull column. Fields assigned before the failing column stay set on BoxRec, so
    ''' a False result can leave the record partly filled.
    ''' </summary>
    Private Function Boxes_GetRowValues(ByRef dbRow As DataRow, ByRef BoxRec As dbBox) As [Boolean]
        Dim bSuccess, bRet As [Boolean]
        Dim strMac As [String]

        Try
            'Init
            ' Assume failure
            bRet = False

            ' Both the row and the target record must exist; otherwise nothing is copied and bRet
            ' stays False.
            If (Not dbRow Is Nothing) And (Not BoxRec Is Nothing) Then

                BoxRec.MacNum = CStr(dbRow("MacNum"))
                BoxRec.IPAddr = CStr(dbRow("IPAddress"))
                BoxRec.BoxName = CStr(dbRow("BoxName"))
                BoxRec.HostName = CStr(dbRow("HostName"))
                BoxRec.DomainName = CStr(dbRow("DomainName"))

                BoxRec.Model = CStr(dbRow("Model"))
                BoxRec.DevType = CInt(dbRow("DevType"))
                BoxRec.OrigType = CInt(dbRow("OrigType"))
                BoxRec.Channels = CInt(dbRow("Channels"))
                BoxRec.Inputs = CInt(dbRow("Inputs"))
                BoxRec.Relays = CInt(dbRow("Relays"))
                BoxRec.VirtRelays = CInt(dbRow("VirtRelays"))
                BoxRec.AuxInputs = CInt(dbRow("AuxInputs"))
                BoxRec.SerialPorts = CInt(dbRow("SerialPorts"))
                BoxRec.Flashers = CInt(dbRow("Flashers"))
                BoxRec.InputChannels = CInt(dbRow("InputChannels"))
                BoxRec.InputConfig = CInt(dbRow("InputConfig"))

                BoxRec.SoftwareMajor = CInt(dbRow("SoftwareMajor"))
                BoxRec.SoftwareMinor = CInt(dbRow("SoftwareMinor"))
                BoxRec.SoftwareBuild = CInt(dbRow("SoftwareBuild"))
                BoxRec.ReplaceMajor = CInt(dbRow("ReplaceMajor"))
                BoxRec.ReplaceMinor = CInt(dbRow("ReplaceMinor"))
                BoxRec.ReplaceBuild = CInt(dbRow("ReplaceBuild"))
                BoxRec.ToolVersMajor = CInt(dbRow("ToolVersMajor"))
                BoxRec.ToolVersMinor = CInt(dbRow("ToolVersMinor"))
                BoxRec.ScanState = CInt(dbRow("ScanState"))

                BoxRec.WasVerified = CBool(dbRow("WasVerified"))
                BoxRec.WasReplaced = CBool(dbRow("WasReplaced"))
                BoxRec.WasRecovered = CBool(dbRow("WasRecovered"))
                BoxRec.UpdateRequired = CBool(dbRow("UpdateRequired"))
                BoxRec.ResetRequired = CBool(dbRow("ResetRequired"))
                BoxRec.FirmSuggest = CBool(dbRow("FirmSuggest"))
                BoxRec.JustScanned = CBool(dbRow("JustScanned"))
                BoxRec.UseDefaults = CBool(dbRow("UseDefaults"))

                BoxRec.LastUpdateName = CStr(dbRow("LastUpdateName"))
                BoxRec.LastUpdateTime = CStr(dbRow("LastUpdateTime"))
                BoxRec.SecureStamp = CStr(dbRow("SecureStamp"))
                ' The column name is written in lower case here and in the SQL below, while the
                ' other names are in mixed case; DataRow lookup by name ignores case when there is
                ' no ambiguity, so both forms reach the same column.
                BoxRec.DialCodeLength = CInt(dbRow("dialcodelength"))
                BoxRec.StartupRev = CStr(dbRow("StartupRev"))
                BoxRec.ReplaceStartup = CStr(dbRow("ReplaceStartup"))
                BoxRec.PlatformRev = CStr(dbRow("PlatformRev"))
                BoxRec.PlatformTag = CStr(dbRow("PlatformTag"))
                BoxRec.FirmwareTag = CStr(dbRow("FirmwareTag"))

                BoxRec.OneWayFlag = CBool(dbRow("OneWayFlag"))
                BoxRec.UseSecure = CBool(dbRow("UseSecure"))
                BoxRec.AskedUnsecure = CBool(dbRow("AskedUnsecure"))
                BoxRec.TimeRev = CStr(dbRow("TimeRev"))
                BoxRec.HasDefaultGroup = CBool(dbRow("HasDefaultGroup"))
                BoxRec.EncryptGroup = CStr(dbRow("EncryptGroup"))

                BoxRec.CommState = CInt(dbRow("CommState"))

                ' Success
                bRet = True
            End If

            ' bSuccess mirrors bRet on both the normal and the exception path, so an exception
            ' after bRet became True still returns True.
            bSuccess = bRet
        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
            bSuccess = bRet
        End Try

        Return bSuccess
    End Function

    ''' <summary>
    ''' Builds one INSERT whose column list and value list must stay in the same order. Text values
    ''' are passed through FixString and wrapped in single quotes, Booleans through FixBool, and
    ''' integers are concatenated as they are. Success means PerformCommand reports exactly one
    ''' affected row. Unlike Boxes_AddEdit, this has no check for an existing MAC, so the database
    ''' decides what happens on a duplicate key.
    ''' </summary>
    Public Function Boxes_Add(BoxRec As dbBox) As [Boolean]
        Dim bSuccess, bRet As [Boolean]
        Dim strSQL As [String]

        Try
            'Init
            ' Assume failure
            bRet = False

            ' Setup SQL
            strSQL = "INSERT INTO BOXES " & _
                     "([MacNum], [IPAddress], [BoxName], [Model], " & _
                     "[DevType], [OrigType], [Channels], [Inputs], " & _
                     "[Relays], [Flashers], [InputChannels], [InputConfig], " & _
                     "[SoftwareMajor], [SoftwareMinor], [SoftwareBuild], " & _
                     "[ToolVersMajor], [ToolVersMinor], [ScanState], [UpdateRequired], " & _
                     "[ResetRequired], [JustScanned], [lastupdatename], " & _
                     "[lastupdatetime], [dialcodelength], [StartupRev], " & _
                     "[DomainName], [HostName], [WasVerified], " & _
                     "[WasReplaced], [ReplaceMajor], [ReplaceMinor], " & _
                     "[ReplaceBuild], [ReplaceStartup], [FirmSuggest], " & _
                     "[SecureStamp], [PlatformRev], [PlatformTag], " & _
                     "[UseDefaults], [OneWayFlag], [UseSecure], " & _
                     "[AskedUnsecure], [VirtRelays], [FirmwareTag], " & _
                     "[TimeRev], [WasRecovered], [AuxInputs], " & _
                     "[SerialPorts], [HasDefaultGroup], [EncryptGroup], [CommState]) " & _
                     "VALUES ('" & _
                     FixString(BoxRec.MacNum) & "', '" & _
                     FixString(BoxRec.IPAddr) & "', '" & _
                     FixString(BoxRec.BoxName) & "', '" & _
                     FixString(BoxRec.Model) & "', " & _
                     BoxRec.DevType & ", " & _
                     BoxRec.OrigType & ", " & _
                     BoxRec.Channels & ", " & _
                     BoxRec.Inputs & ", " & _
                     BoxRec.Relays & ", " & _
                     BoxRec.Flashers & ", " & _
                     BoxRec.InputChannels & ", " & _
                     BoxRec.InputConfig & ", " & _
                     BoxRec.SoftwareMajor & ", " & _
                     BoxRec.SoftwareMinor & ", " & _
                     BoxRec.SoftwareBuild & ", " & _
                     BoxRec.ToolVersMajor & ", " & _
                     BoxRec.ToolVersMinor & ", " & _
                     BoxRec.ScanState & ", " & _
                     FixBool(BoxRec.UpdateRequired) & ", " & _
                     FixBool(BoxRec.ResetRequired) & ", " & _
                     FixBool(BoxRec.JustScanned) & ", '" & _
                     FixString(BoxRec.LastUpdateName) & "', '" & _
                     FixString(BoxRec.LastUpdateTime) & "', " & _
                     BoxRec.DialCodeLength & ", '" & _
                     FixString(BoxRec.StartupRev) & "', '" & _
                     FixString(BoxRec.DomainName) & "', '" & _
                     FixString(BoxRec.HostName) & "', " & _
                     FixBool(BoxRec.WasVerified) & ", " & _
                     FixBool(BoxRec.WasReplaced) & ", " & _
                     BoxRec.ReplaceMajor & ", " & _
                     BoxRec.ReplaceMinor & ", " & _
                     BoxRec.ReplaceBuild & ", '" & _
                     FixString(BoxRec.ReplaceStartup) & "', " & _
                     FixBool(BoxRec.FirmSuggest) & ", '" & _
                     FixString(BoxRec.SecureStamp) & "', '" & _
                     FixString(BoxRec.PlatformRev) & "', '" & _
                     FixString(BoxRec.PlatformTag) & "', " & _
                     FixBool(BoxRec.UseDefaults) & ", " & _
                     FixBool(BoxRec.OneWayFlag) & ", " & _
                     FixBool(BoxRec.UseSecure) & ", " & _
                     FixBool(BoxRec.AskedUnsecure) & ", " & _
                     BoxRec.VirtRelays & ", '" & _
                     FixString(BoxRec.FirmwareTag) & "', '" & _
                     FixString(BoxRec.TimeRev) & "', " & _
                     FixBool(BoxRec.WasRecovered) & ", " & _
                     BoxRec.AuxInputs & ", " & _
                     BoxRec.SerialPorts & ", " & _
                     FixBool(BoxRec.HasDefaultGroup) & ", '" & _
                     FixString(BoxRec.EncryptGroup) & "', " & _
                     BoxRec.CommState & ")"

            ' Write data to DB
            bSuccess = (Me.PerformCommand(strSQL) = 1)
            ' A count of 0 or more than 1, or an exception from the command, leaves bRet False.
            If bSuccess Then
                ' Success
                bRet = True
            End If

            ' Set final return
            bSuccess = bRet
        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
            bSuccess = bRet
        End Try

        Return bSuccess
    End Function

    ''' <summary>
    ''' Merges a list of boxes into BOXES. It loads the matching rows, updates each record's row or
    ''' creates one, and writes each row back at once through the adapter. The result is True only
    ''' when every non-Nothing record with a usable MAC was written without error; a single bad
    ''' record sets False but does not stop the rest.
    ''' </summary>
    Public Function Boxes_AddEdit(BoxRecs As List(Of dbBox), ForceUseDefaults As [Boolean]) As [Boolean]
        ' Init
        Dim iCount As Integer
        Dim bSuccess, bAdd As [Boolean]
        Dim iScanState As Integer
        Dim strSQL As [String]
        Dim BoxRec As dbBox
        Dim strMacNum As [String]
        Dim dbRow As DataRow
        Dim lstFound As HashSet(Of String)

        Try
            ' Assume all is well
            bSuccess = True

            ' A Nothing or empty list does no database work and returns True.
            If (Not BoxRecs Is Nothing) AndAlso (BoxRecs.Count > 0) Then

                ' Build Base SQL
                strSQL = "SELECT * FROM BOXES"

                ' see if we have a single box
                If (BoxRecs.Count = 1) Then
                    ' Only one, set filter
                    If Not (BoxRecs(0) Is Nothing) Then
                        ' With exactly one record, the fill is narrowed to that MAC. If that
                        ' single entry is Nothing or has a blank MAC, the filter is skipped and
                        ' the whole table is loaded.
                        strMacNum = BoxRecs(0).MacNum
                        If Not (String.IsNullOrWhiteSpace(strMacNum)) Then
                            strSQL = strSQL & " WHERE (MacNum='" & FixString(strMacNum) & "')"
                        End If
                    End If
                End If

                ' Create and populate table
                Using tblBoxes As DataTable = New DataTable("BOXES")

                    ' do a dbadapt and fill it with schema
                    Using adpTemp As System.Data.Common.DbDataAdapter = Me.GetDbDataAdapter(strSQL)
                        ' FillSchema with SchemaType.Source brings in the table's primary key.
                        ' Rows.Find below needs that key and throws without it, so this must run
                        ' before Fill and before any lookup.
                        adpTemp.FillSchema(tblBoxes, SchemaType.Source)
                        adpTemp.Fill(tblBoxes)

                        ' Build the commands
                        Using bldCmnd As System.Data.Common.DbCommandBuilder = Me.GetDbCommandBuilder(adpTemp)
                            ' Setup insert/update Commands
                            adpTemp.InsertCommand = bldCmnd.GetInsertCommand()
                            ' The command builder derives INSERT and UPDATE statements from the
                            ' SELECT, and PerformRowUpdate uses them for each row.
                            adpTemp.UpdateCommand = bldCmnd.GetUpdateCommand()

                            ' Tracks MACs already written in this call. When the list holds the
                            ' same MAC twice, only the first record is applied and later ones are
                            ' skipped without marking failure.
                            lstFound = New HashSet(Of String)

                            'loop through list of boxes adding or updating as needed
                            For iCount = 0 To BoxRecs.Count - 1

                                ' Each record has its own Try, so one failing row sets bSuccess
                                ' False and the loop moves on to the next record.
                                Try
                                    ' bAdd and iScanState are reset for every record so that
                                    ' values from the previous iteration never carry over.
                                    bAdd = False

                                    ' Assume old scan state
                                    iScanState = ScanStates.StateUnknown

                                    ' Get record
                                    If (BoxRecs(iCount) IsNot Nothing) Then
                                        BoxRec = BoxRecs(iCount)
                                        strMacNum = BoxRec.MacNum

                                        ' Ignore funny data
                                        If (String.IsNullOrWhiteSpace(strMacNum)) Then
                                            ' A record with a blank MAC counts as a failure but is
                                            ' skipped; a Nothing entry in the list is skipped
                                            ' without affecting the result.
                                            bSuccess = False
                                            Continue For
                                        End If

                                        ' See if we already processed this one
                                        If Not (lstFound.Contains(strMacNum)) Then
                                            ' Find is given the MAC, so the loaded primary key is
                                            ' expected to be that single column. A miss means the
                                            ' box is new. The new row is added to the table only
                                            ' after all its fields are set, then written by
                                            ' PerformRowUpdate. The MAC is recorded in lstFound
                                            ' only after that write, so a record that throws is
                                            ' not marked as done.
                                            dbRow = tblBoxes.Rows.Find(strMacNum)
                                            ' only add the row if this is a new box
                                            If dbRow Is Nothing Then
                                                ' Signal add
                                                bAdd = True

                                                ' Add new row
                                                dbRow = tblBoxes.NewRow()
                                                ' The key column has to be set on a new row here
                                                ' because the general update below never writes
                                                ' MacNum.
                                                dbRow("MacNum") = strMacNum

                                                ' Assume current is NEW
                                                iScanState = ScanStates.StateScanFound
                                            Else
                                                ' Already there 
                                                ' Get Current Scan State
                                                iScanState = CType(dbRow("ScanState"), Integer)
                                            End If

                                            ' Update everything
                                            dbRow("IPAddress") = BoxRec.IPAddr
                                            dbRow("BoxName") = BoxRec.BoxName
                                            dbRow("HostName") = BoxRec.HostName
                                            dbRow("DomainName") = BoxRec.DomainName

                                            ' Hardware
                                            dbRow("Model") = BoxRec.Model
                                            dbRow("DevType") = BoxRec.DevType
                                            dbRow("OrigType") = BoxRec.OrigType
                                            dbRow("Channels") = BoxRec.Channels
                                            dbRow("Inputs") = BoxRec.Inputs
                                            dbRow("Relays") = BoxRec.Relays
                                            dbRow("VirtRelays") = BoxRec.VirtRelays
                                            dbRow("AuxInputs") = BoxRec.AuxInputs
                                            dbRow("SerialPorts") = BoxRec.SerialPorts
                                            dbRow("Flashers") = BoxRec.Flashers
                                            dbRow("InputChannels") = BoxRec.InputChannels
                                            dbRow("InputConfig") = BoxRec.InputConfig

                                            ' Software
                                            dbRow("SoftwareMajor") = BoxRec.SoftwareMajor
                                            dbRow("SoftwareMinor") = BoxRec.SoftwareMinor
                                            dbRow("SoftwareBuild") = BoxRec.SoftwareBuild
                                            dbRow("ReplaceMajor") = BoxRec.ReplaceMajor
                                            dbRow("ReplaceMinor") = BoxRec.ReplaceMinor
                                            dbRow("ReplaceBuild") = BoxRec.ReplaceBuild
                                            dbRow("ToolVersMajor") = BoxRec.ToolVersMajor
                                            dbRow("ToolVersMinor") = BoxRec.ToolVersMinor

                                            ' Status
                                            dbRow("ScanState") = BoxRec.ScanState
                                            ' iScanState was captured before ScanState was
                                            ' overwritten from the record, so the flag logic below
                                            ' can still tell what state the row was in before this
                                            ' update.
                                            dbRow("WasVerified") = BoxRec.WasVerified
                                            dbRow("WasReplaced") = BoxRec.WasReplaced
                                            dbRow("WasRecovered") = BoxRec.WasRecovered
                                            dbRow("UpdateRequired") = BoxRec.UpdateRequired
                                            dbRow("ResetRequired") = BoxRec.ResetRequired
                                            dbRow("FirmSuggest") = BoxRec.FirmSuggest
                                            dbRow("JustScanned") = BoxRec.JustScanned
                                            dbRow("lastupdatename") = BoxRec.LastUpdateName
                                            dbRow("lastupdatetime") = BoxRec.LastUpdateTime
                                            dbRow("SecureStamp") = BoxRec.SecureStamp
                                            dbRow("dialcodelength") = BoxRec.DialCodeLength
                                            dbRow("StartupRev") = BoxRec.StartupRev
                                            dbRow("ReplaceStartup") = BoxRec.ReplaceStartup
                                            dbRow("PlatformRev") = BoxRec.PlatformRev
                                            dbRow("PlatformTag") = BoxRec.PlatformTag
                                            dbRow("FirmwareTag") = BoxRec.FirmwareTag

                                            dbRow("OneWayFlag") = BoxRec.OneWayFlag
                                            dbRow("TimeRev") = BoxRec.TimeRev
                                            dbRow("HasDefaultGroup") = BoxRec.HasDefaultGroup
                                            dbRow("EncryptGroup") = BoxRec.EncryptGroup

                                            dbRow("CommState") = BoxRec.CommState

                                            ' UseDefaults rules: an incoming replaced state always
                                            ' clears it; a new row or ForceUseDefaults copies the
                                            ' incoming value; otherwise an incoming True sets it,
                                            ' and an incoming False leaves the stored value alone.
                                            ' Example: a stored row with UseDefaults True, an
                                            ' incoming False, no force and a state other than
                                            ' replaced keeps True.
                                            If BoxRec.ScanState = ScanStates.StateReplaced Then
                                                ' Yes, always want to set for replaced
                                                dbRow("UseDefaults") = False

                                            ElseIf (bAdd Or ForceUseDefaults) Then
                                                ' If new or we are forcing, set it
                                                dbRow("UseDefaults") = BoxRec.UseDefaults

                                            ElseIf (BoxRec.UseDefaults) Then
                                                ' Input is defaults...set it
                                                dbRow("UseDefaults") = True

                                            End If

                                            'Set usesecure and askedunsecure if we are not replaced
                                            If BoxRec.ScanState = ScanStates.StateReplaced Then
                                                'In replaced state, these flags should be false to avoid confusion
                                                dbRow("UseSecure") = False
                                                ' An incoming replaced state clears both security
                                                ' flags. The ElseIf below copies the incoming values
                                                ' only for a new row or for a row whose stored state
                                                ' was replaced. Any other existing row keeps its
                                                ' stored UseSecure and AskedUnsecure, whatever the
                                                ' record says.
                                                dbRow("AskedUnsecure") = False
                                            ElseIf (bAdd Or (iScanState = ScanStates.StateReplaced)) Then
                                                'coming from the replaced state, we will trust these flags
                                                dbRow("UseSecure") = BoxRec.UseSecure
                                                ' Example: a stored row in the replaced state,
                                                ' updated by a record in another state with
                                                ' UseSecure True, takes True here; the same record
                                                ' against a row that was not replaced changes
                                                ' nothing.
                                                dbRow("AskedUnsecure") = BoxRec.AskedUnsecure
                                            End If


                                            ' See if we are adding
                                            If (bAdd) Then
                                                ' Yes
                                                tblBoxes.Rows.Add(dbRow)
                                            End If

                                            ' Finish row
                                            PerformRowUpdate(adpTemp, dbRow)

                                            ' Mark that we did this one
                                            '   so its not repeated
                                            lstFound.Add(strMacNum)
                                        End If

                                    End If

                                Catch ex As System.Exception
                                    ' Only this record fails; rows already written stay written,
                                    ' and later records are still processed.
                                    bSuccess = False
                                    Trace.WriteLine(ex.ToString())
                                End Try

                            Next

                            ' End Using - bldCmnd
                        End Using
                    End Using

                End Using

            End If

        Catch ex As System.Exception
            ' Reached when loading the table or building the commands fails. No record is written
            ' in that case.
            bSuccess = False
            Trace.WriteLine(ex.ToString())
        End Try

        ' True only if no record failed and no outer error occurred; an empty input also gives
        ' True.
        Return (bSuccess)
    End Function

    ''' <summary>
    ''' Returns True when at least one row of the whole table has AskedUnsecure set, using BoolCond
    ''' to build the condition. A failed query is logged and gives False.
    ''' </summary>
    Public Function Boxes_AnyAskedUnsecure() As [Boolean]
        Dim strSQL As [String]
        Dim bRet As [Boolean]

        bRet = False
        Try

            strSQL = "SELECT COUNT(*) FROM BOXES WHERE " & BoolCond("AskedUnsecure", True)
            ' ExecuteIntQuery returns the single COUNT(*) value; any positive count is enough.
            Dim iCount As Integer = Me.ExecuteIntQuery(strSQL)
            If (iCount > 0) Then
                ' Success
                bRet = True
            End If

        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Shorthand for the two-argument overload with sample boxes included.
    ''' </summary>
    Public Function Boxes_AnyRequireReset(VerifiedOnly As [Boolean]) As [Boolean]
        Dim bRet As [Boolean]

        Try
            ' The inner overload catches its own errors, so this Catch is a second guard that also
            ' yields False.
            bRet = Me.Boxes_AnyRequireReset(VerifiedOnly, False)
        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
            bRet = False
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' True when at least one box has ResetRequired set and also meets the reset state conditions
    ''' from StateConds_Build. It can also require WasVerified and exclude sample MACs. If no state
    ''' condition is produced, no query runs and the result is False.
    ''' </summary>
    Public Function Boxes_AnyRequireReset(VerifiedOnly As [Boolean], ExcludeSample As [Boolean]) As [Boolean]
        Dim bSuccess As [Boolean]

        Dim strSQL As [String]
        Dim bRet As [Boolean]

        Try
            bRet = False

            ' Build base state condition
            Dim strConds As String = Me.StateConds_Build(StateConditionTypes.StateForReset)
            ' An empty condition string would leave a dangling AND in the SQL, so that case
            ' returns False without querying.
            If (strConds.Length > 0) Then

                ' Build SQL
                strSQL = "SELECT COUNT(*) FROM BOXES WHERE " & BoolCond("ResetRequired", True) & " AND " & strConds

                ' Verified only?
                If (VerifiedOnly) Then
                    ' Each optional filter is appended with AND, for example "... WHERE
                    ' <ResetRequired> AND <state conds> AND <WasVerified>" when VerifiedOnly is
                    ' set.
                    strSQL = strSQL & " AND " & BoolCond("WasVerified", True)
                End If

                ' Exclude Sample?
                If ExcludeSample Then
                    ' Drops every row whose MacNum begins with FF-FF-FF; the % wildcard matches
                    ' any remaining characters.
                    strSQL = strSQL & " AND (MacNum NOT LIKE 'FF-FF-FF%')"
                End If

                ' Execute Query
                Dim iCount As Integer = Me.ExecuteIntQuery(strSQL)
                ' Any matching row makes the result True; the exact count is not returned.
                If (iCount > 0) Then
                    ' Success
                    bRet = True
                End If
            End If

            ' Set final return
            bSuccess = bRet
        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
            bSuccess = bRet
        End Try

        Return bSuccess
    End Function

    ''' <summary>
    ''' Shorthand for the two-argument overload with sample boxes included.
    ''' </summary>
    Public Function Boxes_AnyRequireUpdate(VerifiedOnly As [Boolean]) As [Boolean]
        Dim bSuccess As [Boolean]

        Try
            bSuccess = Me.Boxes_AnyRequireUpdate(VerifiedOnly, False)
        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
            bSuccess = False
        End Try

        Return bSuccess
    End Function

    ''' <summary>
    ''' Same pattern as the reset check, but it uses UpdateRequired and the update state conditions.
    ''' An empty condition string returns False without a query.
    ''' </summary>
    Public Function Boxes_AnyRequireUpdate(VerifiedOnly As [Boolean], ExcludeSample As [Boolean]) As [Boolean]
        Dim bSuccess As [Boolean]

        Dim strSQL As [String]
        Dim bRet As [Boolean]

        Try
            bRet = False

            ' Build base state condition
            Dim strConds As String = Me.StateConds_Build(StateConditionTypes.StateForUpdate)
            If (strConds.Length > 0) Then

                ' Build SQL
                strSQL = "SELECT COUNT(*) FROM BOXES WHERE " & BoolCond("UpdateRequired", True) & " AND " & strConds

                ' Verified only?
                If (VerifiedOnly) Then
                    ' When requested, only rows already marked verified are counted.
                    strSQL = strSQL & " AND " & BoolCond("WasVerified", True)
                End If

                ' Exclude Sample?
                If ExcludeSample Then
                    ' Uses the same FF-FF-FF prefix rule as the reset check, so the two checks
                    ' exclude the same set of boxes.
                    strSQL = strSQL & " AND (MacNum NOT LIKE 'FF-FF-FF%')"
                End If

                ' Execute Query
                Dim iCount As Integer = Me.ExecuteIntQuery(strSQL)
                ' Any matching row makes the result True; the exact count is not returned.
                If (iCount > 0) Then
                    ' Success
                    bRet = True
                End If
            End If

            ' Set final return
            bSuccess = bRet
        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
            bSuccess = bRet
        End Try

        Return bSuccess
    End Function

    ''' <summary>
    ''' Checks one MAC against the update state conditions only. It does not look at UpdateRequired,
    ''' so a box can pass here without needing an update. An unknown MAC, a non-matching state or an
    ''' empty condition string all give False.
    ''' </summary>
    Public Function Boxes_CanUpdate(MacNum As String) As [Boolean]
        ' See if the given box is in an updateable state
        Dim bSuccess As [Boolean]

        Dim strSQL As [String]
        Dim bRet As [Boolean]

        Try
            bRet = False

            ' Build base state condition
            Dim strConds As String = Me.StateConds_Build(StateConditionTypes.StateForUpdate)
            If (strConds.Length > 0) Then

                ' Build SQL
                strSQL = "SELECT COUNT(*) FROM BOXES WHERE (MacNum='" & FixString(MacNum) & "') AND " & strConds

                ' Execute Query
                Dim iCount As Integer = Me.ExecuteIntQuery(strSQL)
                ' Any matching row makes the result True.
                If (iCount > 0) Then
                    ' Success
                    bRet = True
                End If
            End If

            ' Set final return
            bSuccess = bRet
        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString())
            ' On error bRet is still False unless the count had already been read, so errors
            ' report the box as not updateable.
            bSuccess = bRet
        End Try

        Return bSuccess
    End Function

#End Region

End Class
