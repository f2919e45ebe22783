' Reads counts, flags and per-box settings from the BOXES table, and resets some of a box's status
' fields. Each method builds SQL text and passes it to the inherited helpers FillDataTable,
' ExecuteIntQuery, ExecuteBoolQuery and PerformCommand. Per-box lookups key on MacNum, which goes
' through MiscSupport.FixString before it is quoted into the WHERE clause. Many counts keep only
' loaded boxes (StateLoaded) or boxes not in StateIgnored, and several add a device condition from
' DevConds_Build; when that builder returns an empty string the query is skipped and the zero
' default stands. Exceptions are caught inside the methods, written to Trace, and turned into a
' default value or False.
Imports System.Data.SQLite
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Public Functions, Boxes Table"

    ''' <summary>
    ''' Looks up the tool version columns for one box and returns True only when a row is found. If
    ''' no row matches or an exception occurs, the Finally block sets VersObj to
    ''' VersFuncs.DefaultVersion, so callers get a version object either way. Example: ToolVersMajor
    ''' 3 and ToolVersMinor 2 give BuildVersion(3, 2, 0).
    ''' </summary>
    Public Function Boxes_GetToolVersion(ByVal MacNum As String, ByRef VersObj As System.Version) As Boolean
        Dim Success As Boolean
        Dim ToolMajor, ToolMinor As Integer

        Try
            Success = False
            Dim CmdStr As String = "SELECT ToolVersMajor, ToolVersMinor FROM BOXES " &
                                   "WHERE MacNum='" & MiscSupport.FixString(MacNum) & "'"
            Using DataTab As DataTable = Me.FillDataTable("BOXES", CmdStr)
                ' Only the first matching row is read.
                If (DataTab.Rows.Count > 0) Then
                    Dim DataRec As DataRow = DataTab.Rows(0)
                    ' The column values are converted implicitly to Integer; a null column raises
                    ' an exception there, which is caught, and the version falls back to the
                    ' default.
                    ToolMajor = DataRec("ToolVersMajor")
                    ToolMinor = DataRec("ToolVersMinor")
                    VersObj = VersFuncs.BuildVersion(ToolMajor, ToolMinor, 0)
                    Success = True
                End If
            End Using
            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        Finally
            ' Finally runs after both Return statements, so the fallback is applied after the
            ' return value has been chosen.
            If Not Success Then VersObj = VersFuncs.DefaultVersion
        End Try
    End Function

    ''' <summary>
    ''' Returns the DialCodeLength column for one box, or 0 when the query throws.
    ''' </summary>
    Public Function Boxes_GetDialCodeLength(ByVal MacNum As String) As Integer
        Dim CmdStr As String
        Dim DialCodeLen As Integer = 0

        Try
            CmdStr = "SELECT DialCodeLength FROM BOXES " &
                     "WHERE MacNum='" & MiscSupport.FixString(MacNum) & "'"
            DialCodeLen = ExecuteIntQuery(CmdStr)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return DialCodeLen
    End Function

    ''' <summary>
    ''' Reports whether the loaded boxes that match the UsesCodes device condition share a single
    ''' dial code length. NumValues receives the number of distinct lengths, and DialCodeLength is
    ''' filled only when that number is exactly 1. Example: lengths 4, 4 and 6 give NumValues 2 and
    ''' DialCodeLength 0, while 4 and 4 give NumValues 1 and DialCodeLength 4.
    ''' </summary>
    Public Function Boxes_GetDialCodeLength(ByRef DialCodeLength As Integer, ByRef NumValues As Integer) As Boolean
        Dim Success As Boolean
        Dim DevCondStr As String
        Dim CmdStr As String

        Try
            Success = False
            NumValues = 0
            DialCodeLength = 0
            DevCondStr = DevConds_Build(New DevConditionParams(DevConditionTypes.UsesCodes))
            ' An empty device condition skips the query, so Success stays False and the Finally
            ' block zeroes both outputs.
            If (Len(DevCondStr) > 0) Then
                CmdStr = "SELECT DISTINCT DialCodeLength FROM BOXES " &
                         "WHERE (ScanState=" & ScanStates.StateLoaded & ") AND " & DevCondStr
                Using DataTab As DataTable = Me.FillDataTable("BOXES", CmdStr)
                    ' The query is DISTINCT, so its row count is the number of different lengths,
                    ' not the number of boxes.
                    NumValues = DataTab.Rows.Count
                    ' Finding no matching boxes still counts as success, with both outputs left at
                    ' 0.
                    If (NumValues = 0) Then
                        Success = True
                    Else
                        If (NumValues = 1) Then DialCodeLength = DataTab.Rows(0)("DialCodeLength")
                        Success = True
                    End If
                End Using
            End If
            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        Finally
            If Not Success Then
                NumValues = 0
                DialCodeLength = 0
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads HasDefaultGroup for one box. A True result means the query ran, not that the flag is
    ''' set. The flag is reset to False first, so an exception leaves it False.
    ''' </summary>
    Public Function Boxes_GetHasDefaultGroup(ByVal MacNum As String, ByRef HasDefaultGroup As Boolean) As Boolean
        Dim CmdStr As String

        Try
            HasDefaultGroup = False
            CmdStr = "SELECT HasDefaultGroup FROM BOXES " &
                     "WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
            HasDefaultGroup = Me.ExecuteBoolQuery(CmdStr)
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the maximum Channels value described below, or 0 when the condition builder returns
    ''' nothing or the query throws.
    ''' </summary>
    Public Function Boxes_GetMaxChannelsForCache() As Integer
        Dim Result As Integer
        Dim CmdStr As String

        Try
            Result = 0
            Dim DevCondStr As String = DevConds_Build(New DevConditionParams(DevConditionTypes.ExcludeFromCache))
            If (DevCondStr.Length > 0) Then
                ' The device condition is negated, so this is the largest channel count among
                ' loaded boxes that do not match ExcludeFromCache. An empty condition gives 0.
                CmdStr = "SELECT MAX(Channels) FROM BOXES " &
                         "WHERE (ScanState=" & ScanStates.StateLoaded & ") AND " &
                         "(NOT " & DevCondStr & ")"
                Result = Me.ExecuteIntQuery(CmdStr)
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    ''' <summary>
    ''' Convenience overload that passes no DevType list, so no extra type clause is added.
    ''' </summary>
    Public Function Boxes_GetNumForDevCondition(ByVal CondType As DevConditionTypes) As Integer
        Return Boxes_GetNumForDevCondition(CondType, Nothing)
    End Function
    ''' <summary>
    ''' Counts loaded boxes that meet the device condition for CondType, optionally narrowed by a
    ''' DevType clause built from ExcludeTypes. Returns 0 when the condition is empty or on any
    ''' exception.
    ''' </summary>
    Public Function Boxes_GetNumForDevCondition(ByVal CondType As DevConditionTypes,
                                                   ByVal ExcludeTypes As List(Of Integer)) As Integer
        Dim NumFound As Integer = 0
        Dim CmdStr As String
        Dim DevCondStr, MatchCondStr As String

        Try
            DevCondStr = DevConds_Build(New DevConditionParams(CondType))
            If (DevCondStr.Length > 0) Then
                CmdStr = "SELECT COUNT(*) FROM BOXES " &
                         "WHERE (ScanState=" & ScanStates.StateLoaded & ") AND " & DevCondStr
                ' For XcodePts only single-channel boxes are counted, so multi-channel boxes that
                ' meet the condition are left out.
                If (CondType = DevConditionTypes.XcodePts) _
                    Then CmdStr &= " AND (Channels=1)"
                If ((ExcludeTypes IsNot Nothing) AndAlso
                    (ExcludeTypes.Count > 0)) _
                Then
                    ' Build_FieldMatchCond gets False as its third argument here, unlike the
                    ' two-argument call used for CommState; the clause it returns is ANDed onto
                    ' the query.
                    MatchCondStr = Build_FieldMatchCond("BOXES.DevType", ExcludeTypes, False)
                    CmdStr &= " AND " & MatchCondStr
                End If
                ' Runs only when the condition string is non-empty; otherwise NumFound keeps its
                ' initial 0.
                NumFound = ExecuteIntQuery(CmdStr)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return NumFound
    End Function

    ''' <summary>
    ''' Counts boxes in the given ScanState across the whole table, with no MacNum prefix exclusion.
    ''' </summary>
    Public Function Boxes_GetNumState(ByVal ScanState As Integer) As Integer
        Dim CmdStr As String
        Dim Result As Integer = 0

        Try
            CmdStr = "SELECT COUNT(*) FROM BOXES " &
                     "WHERE ScanState=" & ScanState
            Result = Me.ExecuteIntQuery(CmdStr)
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    ''' <summary>
    ''' Same count as the single-argument overload, further limited by the BoolCond test on
    ''' WasVerified.
    ''' </summary>
    Public Function Boxes_GetNumState(ByVal ScanState As Integer, ByVal WasVerified As Boolean) As Integer
        Dim CmdStr As String
        Dim Result As Integer = 0

        Try
            CmdStr = "SELECT COUNT(*) FROM BOXES " &
                     "WHERE (ScanState=" & ScanState & ") AND " & BoolCond("WasVerified", WasVerified)
            Result = Me.ExecuteIntQuery(CmdStr)
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    Public Function Boxes_GetNumLoaded(ByVal ExcludeSample As Boolean) As Integer
        Dim CmdStr As String
        Dim Result As Integer = 0

        Try
            CmdStr = "SELECT COUNT(*) FROM BOXES " &
                     "WHERE (ScanState=" & ScanStates.StateLoaded & ")"
            ' When ExcludeSample is True, rows whose MacNum starts with FF-FF-FF are dropped from
            ' the loaded count, using the same prefix test as the CommState and secure-comms
            ' counts below.
            If (ExcludeSample = True) Then CmdStr &= " AND (MacNum NOT LIKE 'FF-FF-FF%')"
            Result = Me.ExecuteIntQuery(CmdStr)
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    ''' <summary>
    ''' Counts every row in BOXES, whatever its state.
    ''' </summary>
    Public Function Boxes_GetNumTotal() As Integer
        Dim CmdStr As String
        Dim Result As Integer = 0

        Try
            CmdStr = "SELECT COUNT(*) FROM BOXES"
            Result = Me.ExecuteIntQuery(CmdStr)
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    ''' <summary>
    ''' Counts boxes in any state other than StateIgnored. Unlike the CommState counts, it includes
    ''' FF-FF-FF MacNums.
    ''' </summary>
    Public Function Boxes_GetNumWorking() As Integer
        Dim CmdStr As String
        Dim Result As Integer = 0

        Try
            CmdStr = "SELECT COUNT(*) FROM BOXES " &
                     "WHERE (ScanState <> " & ScanStates.StateIgnored & ")"
            Result = Me.ExecuteIntQuery(CmdStr)
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    ''' <summary>
    ''' This getter and the ones below each read one integer column for the given MacNum through
    ''' ExecuteIntQuery, and each returns 0 if the query throws.
    ''' </summary>
    Public Function Boxes_GetNumAuxInputs(ByVal MacNum As String) As Integer
        Dim CmdStr As String
        Dim NumAux As Integer = 0

        Try
            CmdStr = "SELECT AuxInputs FROM BOXES " &
                     "WHERE MacNum='" & MiscSupport.FixString(MacNum) & "'"
            NumAux = Me.ExecuteIntQuery(CmdStr)
            Return NumAux
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return NumAux
        End Try
    End Function
    ''' <summary>
    ''' Channels is the column that Boxes_GetMaxChannelsForCache takes the maximum of and that
    ''' XcodePts counting requires to be 1.
    ''' </summary>
    Public Function Boxes_GetNumChannels(ByVal MacNum As String) As Integer
        Dim CmdStr As String
        Dim Channels As Integer = 0

        Try
            CmdStr = "SELECT Channels FROM BOXES " &
                     "WHERE MacNum='" & MiscSupport.FixString(MacNum) & "'"
            Channels = Me.ExecuteIntQuery(CmdStr)
            Return Channels
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Channels
        End Try
    End Function
    ''' <summary>
    ''' InputChannels is a column separate from both Channels and the Inputs column read by the next
    ''' getter.
    ''' </summary>
    Public Function Boxes_GetNumInputChannels(ByVal MacNum As String) As Integer
        Dim CmdStr As String
        Dim InputChans As Integer = 0

        Try
            CmdStr = "SELECT InputChannels FROM BOXES " &
                     "WHERE MacNum='" & MiscSupport.FixString(MacNum) & "'"
            InputChans = Me.ExecuteIntQuery(CmdStr)
            Return InputChans
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return InputChans
        End Try
    End Function
    Public Function Boxes_GetNumInputs(ByVal MacNum As String) As Integer
        Dim CmdStr As String
        Dim NumInputs As Integer = 0

        Try
            CmdStr = "SELECT Inputs FROM BOXES " &
                     "WHERE MacNum='" & MiscSupport.FixString(MacNum) & "'"
            NumInputs = Me.ExecuteIntQuery(CmdStr)
            Return NumInputs
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return NumInputs
        End Try
    End Function
    ''' <summary>
    ''' Relays and VirtRelays are read by separate getters, and neither adds in the other.
    ''' </summary>
    Public Function Boxes_GetNumRelays(ByVal MacNum As String) As Integer
        Dim CmdStr As String
        Dim NumRelays As Integer = 0

        Try
            CmdStr = "SELECT Relays FROM BOXES " &
                     "WHERE MacNum='" & MiscSupport.FixString(MacNum) & "'"
            NumRelays = Me.ExecuteIntQuery(CmdStr)
            Return NumRelays
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return NumRelays
        End Try
    End Function
    Public Function Boxes_GetNumSerialPorts(ByVal MacNum As String) As Integer
        Dim CmdStr As String
        Dim NumSerial As Integer = 0

        Try
            CmdStr = "SELECT SerialPorts FROM BOXES " &
                     "WHERE MacNum='" & MiscSupport.FixString(MacNum) & "'"
            NumSerial = Me.ExecuteIntQuery(CmdStr)
            Return NumSerial
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return NumSerial
        End Try
    End Function
    Public Function Boxes_GetNumVirtRelays(ByVal MacNum As String) As Integer
        Dim CmdStr As String
        Dim NumVRelays As Integer = 0

        Try
            CmdStr = "SELECT VirtRelays FROM BOXES " &
                     "WHERE MacNum='" & MiscSupport.FixString(MacNum) & "'"
            NumVRelays = Me.ExecuteIntQuery(CmdStr)
            Return NumVRelays
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return NumVRelays
        End Try
    End Function
    Public Function Boxes_GetNumFlashers(ByVal MacNum As String) As Integer
        Dim CmdStr As String
        Dim NumFlash As Integer = 0

        Try
            CmdStr = "SELECT Flashers FROM BOXES " &
                     "WHERE MacNum='" & MiscSupport.FixString(MacNum) & "'"
            NumFlash = Me.ExecuteIntQuery(CmdStr)
            Return NumFlash
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return NumFlash
        End Try
    End Function

    ''' <summary>
    ''' Counts boxes that are not ignored, whose MacNum does not start with FF-FF-FF, and whose
    ''' CommState equals the argument. NumFound has no initializer, so after an exception the
    ''' function reaches End Function without a Return and yields the Integer default, 0.
    ''' </summary>
    Public Function Boxes_GetNumWithCommState(ByVal CommState As Integer) As Integer
        Dim CmdStr As String
        Dim NumFound As Integer

        Try
            CmdStr = "SELECT COUNT(*) FROM BOXES WHERE " &
                     "(ScanState <> " & ScanStates.StateIgnored & ") AND " &
                     "(MacNum NOT LIKE 'FF-FF-FF%') AND " &
                     "(CommState=" & CommState & ")"
            NumFound = Me.ExecuteIntQuery(CmdStr)
            Return NumFound
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' List form of the count: the CommState test becomes a match against the values in StateList.
    ''' A Nothing or empty list skips the query, and the function then ends without a Return and
    ''' yields 0, just as after an exception.
    ''' </summary>
    Public Function Boxes_GetNumWithCommState(ByVal StateList As List(Of Integer)) As Integer
        Dim CmdStr, MatchCondStr As String
        Dim NumFound As Integer

        Try
            If ((StateList IsNot Nothing) AndAlso (StateList.Count > 0)) Then
                MatchCondStr = Build_FieldMatchCond("CommState", StateList)
                CmdStr = "SELECT COUNT(*) FROM BOXES WHERE " &
                         "(ScanState <> " & ScanStates.StateIgnored & ") AND " &
                         "(MacNum NOT LIKE 'FF-FF-FF%') AND " & MatchCondStr
                NumFound = Me.ExecuteIntQuery(CmdStr)
                Return NumFound
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Counts boxes that are not ignored and whose MacNum does not start with FF-FF-FF, on the
    ''' secure or non-secure side chosen by UseSecure. Three tests are combined: the stored
    ''' UseSecure flag, PlatformTag against the next-gen platform list, and the AlwaysSecure device
    ''' condition.
    ''' </summary>
    Public Function Boxes_GetNumWithSecureComms(ByVal UseSecure As Boolean) As Integer
        Dim CmdStr As String
        Dim NumFound As Integer = 0

        Try
            Dim DBPlatformCond, NextGenCond, DevCondStr As String
            DBPlatformCond = MiscSupport.BoolCond("UseSecure", UseSecure)
            DevCondStr = DevConds_Build(New DevConditionParams(DevConditionTypes.AlwaysSecure))
            ' GetNextGenPlatforms(False) supplies the PlatformTag values, and Build_ListForSQL
            ' formats them into the list used with IN or NOT IN.
            Dim NextGenList As List(Of String) = DeviceInfo.GetNextGenPlatforms(False)
            Dim NextGenForSQL As String = Build_ListForSQL(NextGenList)
            ' With no next-gen list, the next-gen term repeats the flag test, so the query depends
            ' only on the flag and the device condition.
            If (String.IsNullOrWhiteSpace(NextGenForSQL) = True) Then
                NextGenCond = DBPlatformCond
            Else
                If (UseSecure = True) Then
                    NextGenCond = "(PlatformTag IN " & NextGenForSQL & ")"
                Else
                    NextGenCond = "(PlatformTag NOT IN " & NextGenForSQL & ")"
                End If
            End If
            ' UseSecure=True counts a box when any one of three holds: its UseSecure flag is
            ' set, its PlatformTag is in the next-gen list, or it matches the AlwaysSecure
            ' condition. UseSecure=False requires all three to fail, so the two counts never
            ' overlap. For example, a box with the flag clear but a next-gen PlatformTag is
            ' counted only for True.
            If (String.IsNullOrWhiteSpace(NextGenCond) = False) And (String.IsNullOrWhiteSpace(DevCondStr) = False) Then
                ' This is reached only when both the next-gen term and the device condition are
                ' non-blank; otherwise NumFound stays 0.
                CmdStr = "SELECT COUNT(*) FROM BOXES WHERE " &
                               "(ScanState <> " & ScanStates.StateIgnored & ") AND " &
                               "(MacNum NOT LIKE 'FF-FF-FF%') AND "
                If (UseSecure = True) Then
                    CmdStr &= "(" & DBPlatformCond & " OR " & NextGenCond & " OR " & DevCondStr & ")"
                Else
                    CmdStr &= "(" & DBPlatformCond & " AND " & NextGenCond & " AND (NOT " & DevCondStr & "))"
                End If
                NumFound = Me.ExecuteIntQuery(CmdStr)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return NumFound
    End Function

    ''' <summary>
    ''' Reads OneWayFlag for one box. True means the query ran; the flag is reset first, so an
    ''' exception leaves it False.
    ''' </summary>
    Public Function Boxes_GetOneWayFlag(ByVal MacNum As String, ByRef OneWayFlag As Boolean) As Boolean
        Dim CmdStr As String

        Try
            OneWayFlag = False
            CmdStr = "SELECT OneWayFlag FROM BOXES " &
                     "WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
            OneWayFlag = ExecuteBoolQuery(CmdStr)
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True whenever the query runs without throwing, even if no row matches.
    ''' </summary>
    Public Function Boxes_GetScanState(ByVal MacNum As String, ByRef ScanState As Integer) As Boolean
        Dim CmdStr As String

        Try
            Dim TempState As Integer
            ScanState = 0
            CmdStr = "SELECT ScanState FROM BOXES " &
                     "WHERE MacNum='" & MiscSupport.FixString(MacNum) & "'"
            TempState = ExecuteIntQuery(CmdStr)
            ' Only a positive stored state is copied out; a zero or negative value leaves
            ' ScanState at 0.
            If (TempState > 0) Then ScanState = TempState
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Collects the MacNums of other boxes in StateRescan that share the failover record's PeerIP
    ''' and DevType, sorted by MacNum. The record's own MacNum is excluded.
    ''' </summary>
    Public Function Boxes_GetUnknownFailoverMatches(ByVal SourceRec As dbFailover,
                                                    ByRef FailMacs As List(Of String)) As Boolean
        Dim CmdStr As String
        Dim Success As Boolean = True
        Dim PeerMac As String

        Try
            ' The list is created before the query, so the Finally block has a list to clear; on
            ' failure the caller gets an empty list and False.
            FailMacs = New List(Of String)
            CmdStr = "SELECT MacNum FROM BOXES " &
                     "WHERE (IPAddress='" & MiscSupport.FixString(SourceRec.PeerIP) & "') AND " &
                     "(DevType=" & SourceRec.DevType & ") AND " &
                     "(ScanState=" & ScanStates.StateRescan & ") AND " &
                     "(MacNum <> '" & MiscSupport.FixString(SourceRec.MacNum) & "') " &
                     "ORDER BY MacNum"
            Using DataTab As DataTable = Me.FillDataTable("BOXES", CmdStr)
                For Each DataRow As DataRow In DataTab.Rows
                    PeerMac = DataRow("MacNum")
                    FailMacs.Add(PeerMac)
                Next
            End Using
            Return Success
        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If Not Success Then
                FailMacs.Clear()
            End If
        End Try
    End Function

    Public Function Boxes_GetVerifiedState(ByVal MacNum As String, ByRef WasVerified As Boolean) As Boolean
        Dim CmdStr As String

        Try
            WasVerified = False
            CmdStr = "SELECT WasVerified FROM BOXES " &
                     "WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
            WasVerified = ExecuteBoolQuery(CmdStr)
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when a box with a different MacNum already uses HostName; an empty HostName
    ''' returns False without a query. When DomainName is given, a clash counts only if the other
    ''' box stores the same domain or an empty one. With no DomainName, any matching host name
    ''' counts.
    ''' </summary>
    Public Function Boxes_HostNameIsUsed(ByVal MacNum As String, ByVal HostName As String, ByVal DomainName As String) As Boolean
        Dim CmdStr As String
        Dim HostUsed As Boolean = False

        Try
            If (Len(HostName) > 0) Then
                CmdStr = "SELECT COUNT(*) FROM BOXES " &
                         "WHERE (HostName='" & MiscSupport.FixString(HostName) & "') AND " &
                         "(MacNum <> '" & MiscSupport.FixString(MacNum) & "')"
                If (Len(DomainName) > 0) Then CmdStr &= " AND ((DomainName='') OR " &
                                                        "(DomainName='" & MiscSupport.FixString(DomainName) & "'))"
                If (ExecuteIntQuery(CmdStr) > 0) Then
                    HostUsed = True
                End If
            End If
            Return HostUsed
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return HostUsed
        End Try
    End Function

    ''' <summary>
    ''' Checks IPAddr against four sources in order and stops at the first hit: non-ignored boxes,
    ''' NETWORK rows for other MacNums, ignored boxes, then failover peer entries. IgnoredOnly is
    ''' True only when the hit came from one of the last two checks.
    ''' </summary>
    Public Function Boxes_IPAddressInUse(ByVal IPAddr As String,
                                         ByVal MacNum As String,
                                         ByRef IgnoredOnly As Boolean) As Boolean
        Dim CmdStr As String
        Dim AddrUsed As Boolean = False
        'Check the boxes (and ignored boxes):
        Try
            IgnoredOnly = False
            If (AddrUsed = False) Then
                CmdStr = "SELECT COUNT(*) FROM BOXES " &
                         "WHERE (IPAddress='" & MiscSupport.FixString(IPAddr) & "') AND " &
                         "(MacNum <> '" & MiscSupport.FixString(MacNum) & "') AND " &
                         "(ScanState <> " & ScanStates.StateIgnored & ")"
                If (ExecuteIntQuery(CmdStr) > 0) Then
                    AddrUsed = True
                End If
            End If
            If (AddrUsed = False) Then
                ' NETWORK rows are matched on EditIP, limited by the BoolCond test for EditDHCP
                ' False and by a MacNum other than the one passed in.
                CmdStr = "SELECT COUNT(*) FROM NETWORK WHERE " &
                         BoolCond("EditDHCP", False) & " AND " &
                         "(EditIP='" & MiscSupport.FixString(IPAddr) & "') AND " &
                         "(MacNum <> '" & MiscSupport.FixString(MacNum) & "')"
                If (ExecuteIntQuery(CmdStr) > 0) Then
                    AddrUsed = True
                End If
            End If
            'Check the ignored boxes:
            If (AddrUsed = False) Then
                CmdStr = "SELECT COUNT(*) FROM BOXES " &
                         "WHERE (IPAddress='" & MiscSupport.FixString(IPAddr) & "') AND " &
                         "(MacNum <> '" & MiscSupport.FixString(MacNum) & "') AND " &
                         "(ScanState=" & ScanStates.StateIgnored & ")"
                If (ExecuteIntQuery(CmdStr) > 0) Then
                    AddrUsed = True
                    IgnoredOnly = True
                End If
            End If
            If (AddrUsed = False) Then
                ' A failover row whose PeerIP equals IPAddr counts unless box MacNum already holds
                ' IPAddr in BOXES. That exemption applies whichever failover record carries the
                ' peer address.
                CmdStr = "SELECT COUNT(*) FROM FAILOVER AS A WHERE (A.PeerIP='" & MiscSupport.FixString(IPAddr) & "') AND " &
                         "(NOT EXISTS (SELECT B.MacNum FROM BOXES AS B WHERE " &
                         "(B.MacNum='" & MiscSupport.FixString(MacNum) & "') AND " &
                         "(B.IPAddress='" & MiscSupport.FixString(IPAddr) & "')))"
                If (ExecuteIntQuery(CmdStr) > 0) Then
                    AddrUsed = True
                    IgnoredOnly = True
                End If
            End If
            Return AddrUsed
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return AddrUsed
        End Try
    End Function

    ''' <summary>
    ''' Every box in StateBadPasswd moves to StateBadPasswdLocked in one statement. The result is
    ''' True even when no rows change.
    ''' </summary>
    Public Function Boxes_PrepareBadPasswdForFTP() As Boolean
        Dim CmdStr As String

        Try
            CmdStr = "UPDATE BOXES SET ScanState=" & ScanStates.StateBadPasswdLocked &
                     " WHERE ScanState=" & ScanStates.StateBadPasswd
            PerformCommand(CmdStr)
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rewrites one box after an address is assigned. With static addressing the new IPAddress is
    ''' stored; with DHCP that column is left unchanged.
    ''' </summary>
    Public Function Boxes_RefreshAfterIPAssign(ByVal MacNum As String,
                                               ByVal UseDHCP As Boolean,
                                               ByVal IPAddr As String) As Boolean
        Dim CmdStr As String

        Try
            Dim Success As Boolean = False
            CmdStr = "UPDATE BOXES SET "
            If (UseDHCP = False) Then CmdStr &= "IPAddress='" & MiscSupport.FixString(IPAddr) & "', "
            ' The status flags are cleared and the box drops back to StateRescan, so it must be
            ' scanned and verified again.
            CmdStr &= "WasVerified=" & FixBool(False) & ", " &
                      "ResetRequired=" & FixBool(False) & ", " &
                      "UpdateRequired=" & FixBool(False) & ", " &
                      "FirmSuggest=" & FixBool(False) & ", " &
                      "WasReplaced=" & FixBool(False) & ", " &
                      "HasDefaultGroup=" & FixBool(False) & ", " &
                      "ScanState=" & ScanStates.StateRescan &
                      " WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
            If (Me.PerformCommand(CmdStr) = 0) Then
                Success = True
            ElseIf (Me.Devices_RemoveBoxData(MacNum, False) = False) Then
                Success = True
            End If
            Return Not Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Like Boxes_RefreshAfterIPAssign, but clears only WasVerified and ResetRequired and leaves
    ''' ScanState unchanged. The result is True whenever no exception occurs, even if no row
    ''' matched.
    ''' </summary>
    Public Function Boxes_RefreshAfterIPSynch(ByVal MacNum As String,
                                              ByVal UseDHCP As Boolean, ByVal IPAddr As String,
                                              ByRef RecsChanged As Boolean) As Boolean
        Dim CmdStr As String

        Try
            RecsChanged = False
            CmdStr = "UPDATE BOXES SET "
            If (UseDHCP = False) Then CmdStr &= "IPAddress='" & MiscSupport.FixString(IPAddr) & "', "
            CmdStr &= "WasVerified=" & FixBool(False) & ", " &
                      "ResetRequired=" & FixBool(False) &
                      " WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
            ' NETWORK is updated only when PerformCommand reports a count above zero for the BOXES
            ' update; in that case RecsChanged is set.
            If (Me.PerformCommand(CmdStr) > 0) Then
                Dim TempAddr As String

                RecsChanged = True
                ' Under DHCP, FileIP gets the fixed literal address instead of IPAddr.
                If (UseDHCP = True) Then
                    TempAddr = "0.0.0.0"
                Else
                    TempAddr = IPAddr
                End If
                CmdStr = "UPDATE NETWORK SET OrigDHCP={0}, FileDHCP={0}, " &
                         "FileIP='{1}' WHERE (MacNum='{2}')"
                ' String.Format fills {0} twice, so OrigDHCP and FileDHCP always receive the same
                ' value.
                CmdStr = String.Format(CmdStr, FixBool(UseDHCP), FixString(TempAddr), FixString(MacNum))
                Me.PerformCommand(CmdStr)
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

End Class
