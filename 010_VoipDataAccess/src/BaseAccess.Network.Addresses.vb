' Holds the queries on the NETWORK table, which has one row per MacNum, for the shared BaseAccess
' class. Each method builds its SQL as text, escaping string values with FixString, and runs it
' through the inherited helpers ExecuteIntQuery, ExecuteBoolQuery, PerformCommand or
' FillDataTable. Rows come back as dbNetwork objects filled by Network_GetRowValues. The conflict
' and in-use checks test multicast addresses, ports and default IPs across all rows. The
' Get*AddrToUse routines pick the address/port pair already shared by the most rows. Every public
' method catches its own exceptions, writes them to Trace and returns a failure value instead of
' throwing.
Imports System.Data.SQLite
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.FieldSupport.General
Imports VoipDataAccess.FieldSupport
Imports VoipDataAccess.DataSupport
Imports Microsoft.VisualBasic.ApplicationServices
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport.MiscSupport

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Network Table"

    ''' <summary>
    ''' Counts the distinct combinations of the nine setup, debug and v1 port/multicast columns over
    ''' all rows. When every row holds identical values, the count is 1 and the answer is False. For
    ''' example, two rows that differ only in debugport give 2, which returns True. An empty table
    ''' gives 0, which also returns False.
    ''' </summary>
    Public Function Network_DataConflictsExist() As Boolean
        Dim Sql As String
        Dim Answer As Boolean = False

        Try
            'duplicate values aren't allowed for the following Network Table fields:
            'v1ctlport, v1mcast, setupport, secsetupport, router port, setupmcast, debugport, debugsecport, debugmcast
            'if any conflicts are found return True
            Sql = "SELECT COUNT(*) FROM (" & _
                  "SELECT DISTINCT v1ctlport, v1mcast, setupport, secsetupport, " & _
                  "RouterPort, setupmcast, debugport, debugsecport, debugmcast FROM NETWORK)"
            If (ExecuteIntQuery(Sql) > 1) Then
                '1 value means no conflicts
                Answer = True
            End If

            Return Answer

        Catch excp As Exception
            ' Any database error is reported as "no conflict" rather than thrown.
            Trace.WriteLine(excp.ToString)
            Return Answer
        End Try
    End Function

    ''' <summary>
    ''' Returns True when another box (a different MacNum) set to DHCP by EditDHCP already uses this
    ''' DefaultIP. The current box's own row is excluded, so re-saving its unchanged value does not
    ''' count as a clash.
    ''' </summary>
    Public Function Network_DefaultIpInUse(ByVal IPAddr As String, ByVal MacNum As String) As Boolean
        Dim Sql As String
        Dim Answer As Boolean = False

        Try
            ' A null, empty or whitespace address skips the query and is never reported as in use.
            If (String.IsNullOrWhiteSpace(IPAddr) = False) Then
                'default IP addresses must be unique for DHCP boxes
                Sql = "SELECT COUNT(*) FROM NETWORK WHERE " & BoolCond("EditDHCP", True) & _
                    " AND (DefaultIP='" & FixString(IPAddr) & "')" & _
                    " AND (MacNum <> '" & FixString(MacNum) & "')"
                If (ExecuteIntQuery(Sql) > 0) Then
                    Answer = True
                End If
            End If

            Return Answer

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
            Return Answer
        End Try
    End Function

    ''' <summary>
    ''' Builds one OR clause across every multicast address column that NetAddrTypes maps to, then
    ''' counts matching rows. ExcludeItems removes types from the search, for instance the type
    ''' being edited, so a box is not matched against itself. A Nothing list excludes nothing. An
    ''' empty address returns False without a query.
    ''' </summary>
    Public Function Network_MulticastAddrInUse(MulticastAddr As String, ExcludeItems As List(Of NetAddrTypes)) As Boolean
        Dim Sql As String
        Dim Field As String
        Dim Qry As String
        Dim ValueStr As String
        Dim Include As Boolean
        Dim Vals As Array
        Dim Index As Integer
        Dim Answer As Boolean = False

        Try
            If (Len(MulticastAddr) > 0) Then
                'see if the given multicast address is used by Network table entries
                'the Network table address fields that may have a multicast address current contain:
                'v1mcast, v2ctlmcast, v2audiomcast, setupmcast, and debugmcast
                Qry = ""
                ValueStr = FixString(MulticastAddr)
                ' The enum's values drive the column list, so a new NetAddrTypes member is
                ' searched automatically once Network_GetAddrField returns a column for it.
                Vals = [Enum].GetValues(GetType(NetAddrTypes))
                If (Vals.Length > 0) Then
                    For Index = 0 To Vals.Length - 1
                        Field = ""
                        Include = True
                        Dim Temp As NetAddrTypes = CType(Vals(Index), NetAddrTypes)
                        'NOTE: if no enum values are assigned an 'Unknown' will take the 0 value that
                        '      must be skipped

                        If (Temp = NetAddrTypes.Unknown) Then
                            Include = False
                        ElseIf (ExcludeItems IsNot Nothing) Then
                            If (ExcludeItems.Contains(Temp)) Then Include = False
                        End If

                        If (Include) Then
                            ' A type with no column comes back as an empty string and adds
                            ' nothing. For example, if two types map to columns A and B and the
                            ' value is x, Qry becomes "(A='x') OR (B='x')".
                            Field = Network_GetAddrField(Temp)
                            If (Len(Field) > 0) Then
                                If (Len(Qry) > 0) Then Qry &= " OR "
                                Qry &= "(" & Field & "='" & ValueStr & "')"
                            End If
                        End If
                    Next
                    ' If every type was skipped or excluded, Qry stays empty and no query runs, so
                    ' the answer is False.
                    If (Len(Qry) > 0) Then
                        Sql = "SELECT COUNT(*) FROM NETWORK WHERE " & Qry
                        If (ExecuteIntQuery(Sql) > 0) Then
                            Answer = True
                        End If
                    End If
                End If
            End If

            Return Answer

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
            Return Answer
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as Network_MulticastAddrInUse, but over the port columns from
    ''' Network_GetPortField. Zero or negative ports return False without a query.
    ''' </summary>
    Public Function Network_MulticastPortInUse(MulticastPort As Integer, ExcludeItems As List(Of NetPortTypes)) As Boolean
        Dim Sql As String
        Dim Field As String
        Dim Qry As String
        Dim Include As Boolean
        Dim Vals As Array
        Dim Index As Integer
        Dim Answer As Boolean = False

        Try
            If (MulticastPort > 0) Then
                'see if the given multicast port is used by Network table entries
                'the Network table port fields that may have a multicast address currently contain:
                'v1ctlport, v2ctlport, v2audioport, setupport, secsetupport and debugport
                Qry = ""
                Vals = [Enum].GetValues(GetType(NetPortTypes))
                If (Vals.Length > 0) Then
                    For Index = 0 To Vals.Length - 1
                        Field = ""
                        Include = True
                        Dim Temp As NetPortTypes = CType(Vals(Index), NetPortTypes)
                        'NOTE: if no enum values are assigned an 'Unknown' will take the 0 value that
                        '      must be skipped

                        If (Temp = NetPortTypes.Unknown) Then
                            Include = False
                        ElseIf (ExcludeItems IsNot Nothing) Then
                            If (ExcludeItems.Contains(Temp)) Then Include = False
                        End If

                        If (Include) Then
                            Field = Network_GetPortField(Temp)
                            If (Len(Field) > 0) Then
                                If (Len(Qry) > 0) Then Qry &= " OR "
                                ' The port is an Integer, so it is appended unquoted as a numeric
                                ' comparison, for example "(F=5000)".
                                Qry &= "(" & Field & "=" & MulticastPort & ")"
                            End If
                        End If
                    Next
                    If (Len(Qry) > 0) Then
                        Sql = "SELECT COUNT(*) FROM NETWORK WHERE " & Qry
                        If (ExecuteIntQuery(Sql) > 0) Then
                            Answer = True
                        End If
                    End If
                End If
            End If

            Return Answer

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
            Return Answer
        End Try
    End Function

    ''' <summary>
    ''' Inserts one full NETWORK row for NetRec. The column list and the VALUES list must stay in
    ''' the same order, because values are matched to columns by position. Multicast, file/edit IP
    ''' and netmask fields pass through DeviceSupport.EnsureIPData. The other text passes through
    ''' FixString, and booleans go through FixBool. Numeric fields are appended as bare numbers.
    ''' </summary>
    Public Function Network_Add(ByVal NetRec As dbNetwork) As Boolean
        Dim Answer As Boolean = False
        Dim Sql As String

        Try
            'this function adds a record to the Network table

            Sql = "INSERT INTO NETWORK ([MacNum], " & _
                                "[OrigDHCP], [FileDHCP], [EditDHCP], " & _
                                "[FileIP], [EditIP], [netmask], [gateway], " & _
                                "[syslogd], [syslogdip], [syslogdport], [syslogdtransport], " & _
                                "[v1ctlport], [v1mcast], [v2ctlport], [v2ctlmcast], [v2audioport], [v2audiomcast], " & _
                                "[setupport], [secsetupport], [RouterPort], [setupmcast], " & _
                                "[DNS1], [DNS2], [TimeServer], [Beacon], [TOSBits], [StunServer], " & _
                                "[debugport], [debugsecport], [debugmcast], " & _
                                "[SIPExternIP], [DHCPTimeout], [DefaultIP], [DefaultNM], " & _
                                "[DefaultGW], [LLMNR], [NtpOrder], [HttpsDefault], [HttpsFlag], [HttpsOnly]) " & _
                    "VALUES ('" & FixString(NetRec.MacNum) & "', " & _
                            FixBool(NetRec.OrigDHCP) & ", " & _
                            FixBool(NetRec.FileDHCP) & ", " & _
                            FixBool(NetRec.EditDHCP) & ", '" & _
                            DeviceSupport.EnsureIPData(NetRec.FileIP) & "', '" & _
                            DeviceSupport.EnsureIPData(NetRec.EditIP) & "', '" & _
                            DeviceSupport.EnsureIPData(NetRec.NetMask) & "', '" & FixString(NetRec.Gateway) & "', " & _
                            FixBool(NetRec.SysLogD) & ", '" & FixString(NetRec.SysLogDIP) & "', " & NetRec.SysLogDPort & ", " & NetRec.SyslogDTransport & ", " & _
                            NetRec.V1CtlPort & ", '" & DeviceSupport.EnsureIPData(NetRec.V1Mcast) & "', " & _
                            NetRec.V2CtlPort & ", '" & DeviceSupport.EnsureIPData(NetRec.V2CtlMcast) & "', " & _
                            NetRec.V2AudioPort & ", '" & DeviceSupport.EnsureIPData(NetRec.V2AudioMcast) & "', " & _
                            NetRec.SetupPort & ", " & NetRec.SecSetupPort & ", " & NetRec.RouterPort & ", '" & _
                            DeviceSupport.EnsureIPData(NetRec.SetupMcast) & "', '" & _
                            FixString(NetRec.DNS1) & "', '" & FixString(NetRec.DNS2) & "', '" & FixString(NetRec.TimeServer) & "', " & FixBool(NetRec.Beacon) & ", " & _
                            NetRec.TOSBits & ", '" & FixString(NetRec.StunServer) & "', " & _
                            NetRec.DebugPort & ", " & NetRec.DebugSecPort & ", '" & _
                            DeviceSupport.EnsureIPData(NetRec.DebugMcast) & "', '" & _
                            FixString(NetRec.SIPExternIP) & "', " & NetRec.DHCPTimeout & ", '" & _
                            FixString(NetRec.DefaultIP) & "', '" & FixString(NetRec.DefaultNM) & "', '" & FixString(NetRec.DefaultGW) & "', " & _
                            FixBool(NetRec.LLMNR) & ", " & NetRec.NtpOrder & ", " & _
                            FixBool(NetRec.HttpsDefault) & ", " & FixBool(NetRec.HttpsFlag) & ", " & FixBool(NetRec.HttpsOnly) & ")"

            ' Success means exactly one row was affected. Any other count, or an exception such as
            ' a constraint failure on a duplicate key, returns False.
            If (PerformCommand(Sql) = 1) Then
                Answer = True
            End If

            Return Answer

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
            Return Answer
        End Try
    End Function

    ''' <summary>
    ''' Blanks both DNS entries for one box. RecsChanged tells the caller whether anything actually
    ''' changed. The return value only signals whether the command ran without an exception.
    ''' </summary>
    Public Function Network_ClearDNS(MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim Sql As String

        Try
            ' RecsChanged is reset first so that an exception leaves it False.
            RecsChanged = False
            Sql = "UPDATE NETWORK SET dns1='', dns2='' WHERE (MacNum='" & FixString(MacNum) & "')" & _
                  " AND ((dns1 <> '') OR (dns2 <> ''))"
            If (PerformCommand(Sql) > 0) Then
                RecsChanged = True
            End If

            Return True

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads the row for MacNum into a new dbNetwork. NetRec is replaced only when a row exists. If
    ''' none is found, the caller's object is left as passed in and False is returned. If more than
    ''' one row matched, only the first is used.
    ''' </summary>
    Public Function Network_GetItem(ByRef NetRec As dbNetwork, ByVal MacNum As String) As Boolean
        Dim Sql As String
        Dim Answer As Boolean = False

        Try

            'retreive the Network record for the given MacNum
            Sql = "SELECT * FROM NETWORK WHERE (MacNum='" & FixString(MacNum) & "')"
            'if the record is found, save its data fields in our class
            Using Tbl As DataTable = FillDataTable("NETWORK", Sql)
                If (Tbl.Rows.Count > 0) Then
                    Dim Row As DataRow = Tbl.Rows(0)
                    NetRec = New dbNetwork
                    ' NetRec has already been replaced at this point, so a False return here can
                    ' leave the caller holding a partly filled record.
                    If (Network_GetRowValues(Row, NetRec)) Then
                        Answer = True
                    End If
                End If
            End Using

            Return Answer

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
            Return Answer
        End Try
    End Function

    ''' <summary>
    ''' Returns boxes whose scan reached StateLoaded and whose desired EditDHCP is off. The extra
    ''' box condition comes from DevConds_Build for AllowNetChange, written against the BOXES alias
    ''' "B". The result is all-or-nothing: any failure empties the list.
    ''' </summary>
    Public Function Network_GetForStaticChange(ByRef NetRecs As List(Of dbNetwork)) As Boolean
        Dim Sql, BoxCondition As String
        Dim Result As Boolean

        Try
            'return a list of Dynamic (DHCP) boxes that ran successfully, but failed to go to static
            'these boxes have a desired EditDHCP (off) status that is different from their file DHCP (on)  status 
            Result = True
            NetRecs = New List(Of dbNetwork)
            BoxCondition = DevConds_Build(New DevConditionParams("B", DevConditionTypes.AllowNetChange))

            ' An empty condition string cannot be placed after AND, so the method fails instead of
            ' running a query without that filter.
            If (String.IsNullOrWhiteSpace(BoxCondition)) Then
                Result = False
            Else
                'retreive the Network records for boxes that meet certain conditions and also returned a successful change in
                'status from contnrol
                Sql = "SELECT N.* FROM NETWORK AS N INNER JOIN BOXES AS B ON N.MacNum=B.MacNum" & _
                      " WHERE (B.ScanState=" & CInt(ScanStates.StateLoaded) & ")" & _
                      " AND " & BoolCond("N.EditDHCP", False) & _
                      " AND " & BoxCondition & _
                      " ORDER BY N.MacNum"

                Using Tbl As DataTable = FillDataTable("NETWORK", Sql)
                    For Each Row As DataRow In Tbl.Rows
                        Dim NetRec As New dbNetwork
                        ' A single row that fails conversion marks the whole call failed. The
                        ' Finally block then discards even the rows that converted successfully.
                        If (Network_GetRowValues(Row, NetRec) = False) Then
                            Result = False
                        Else
                            NetRecs.Add(NetRec)
                        End If
                    Next
                End Using
            End If

        Catch excp As Exception
            Result = False
            Trace.WriteLine(excp.ToString)
        Finally
            'clear the list on error
            If (Not Result) Then NetRecs.Clear()
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Loads every row into a dictionary keyed by MacNum. A row that fails conversion is left out
    ''' and the return becomes False, while the other rows are kept. A duplicate MacNum makes
    ''' Dictionary.Add throw. Unlike the static-IP list, the partly filled dictionary is not cleared
    ''' in that case.
    ''' </summary>
    Public Function Network_GetAllData(ByRef NetRecs As Dictionary(Of String, dbNetwork)) As Boolean
        Dim Sql As String
        Dim Macnum As String
        Dim EnstRec As dbNetwork
        Dim Answer As Boolean = True

        Try

            NetRecs = New Dictionary(Of String, dbNetwork)
            Sql = "SELECT * FROM NETWORK ORDER BY MacNum"

            Using Tbl As DataTable = FillDataTable("NETWORK", Sql)
                For Each Row As DataRow In Tbl.Rows
                    EnstRec = New dbNetwork
                    Macnum = CStr(Row.Item("MacNum"))
                    If (Network_GetRowValues(Row, EnstRec) = False) Then
                        Answer = False
                    Else
                        NetRecs.Add(Macnum, EnstRec)
                    End If
                Next
            End Using

            Return Answer

        Catch excp As Exception
            Answer = False
            Trace.WriteLine(excp.ToString)
            Return Answer
        End Try
    End Function

    ''' <summary>
    ''' Returns the box's EditDHCP flag as read by ExecuteBoolQuery. An exception yields False, so a
    ''' failed read cannot be told apart from a static box.
    ''' </summary>
    Public Function Network_GetDHCP(ByVal MacNum As String) As Boolean
        Dim Sql As String
        Dim Answer As Boolean = False

        Try
            Sql = "SELECT EditDHCP FROM NETWORK WHERE MacNum='" & FixString(MacNum) & "'"
            Answer = ExecuteBoolQuery(Sql)

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
        End Try

        Return Answer
    End Function

    Public Function Network_GetAllStatic(ByRef StaticIPS As Dictionary(Of String, String)) As Boolean
        Dim Sql As String
        Dim Macnum As String
        Dim IpAddr As String
        Dim Answer As Boolean = True

        Try
            StaticIPS = New Dictionary(Of String, String)
            Sql = "SELECT MacNum, EditIP FROM NETWORK WHERE " & BoolCond("EditDHCP", False) & _
                  " AND (EditIP <> '0.0.0.0') ORDER BY MacNum"
            Using Tbl As DataTable = FillDataTable("NETWORK", Sql)
                For Each Row As DataRow In Tbl.Rows
                    Macnum = CStr(Row.Item("MacNum"))
                    IpAddr = CStr(Row.Item("EditIP"))
                    ' A repeated MacNum makes Add throw. The Catch then sets Answer to False, and
                    ' the Finally block empties the dictionary.
                    StaticIPS.Add(Macnum, IpAddr)
                Next
            End Using

            Return Answer

        Catch excp As Exception
            Answer = False
            Trace.WriteLine(excp.ToString)
            Return Answer
        Finally
            ' Finally runs after the Return value has already been taken, so this clears the same
            ' dictionary object the caller receives.
            If (Answer = False) Then StaticIPS.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Returns the TOS value only when every row that has one assigned agrees on it. Rows holding
    ''' DeviceConstants.TOS_DUMMY are ignored. For example, rows with 0, 0 and TOS_DUMMY give one
    ''' distinct value and return 0. Rows with 0 and 184 give two and return -1. An empty table, or
    ''' one where every row is TOS_DUMMY, also returns -1.
    ''' </summary>
    Public Function Network_GetActiveTOS() As Integer
        Dim Sql As String
        Dim Answer As Integer = -1

        Try
            'see if all entries in the Network table have the same TOS value
            'a 999 value is allowed to indicate that a TOS value has not yet been assigned
            Sql = "SELECT DISTINCT TOSBits FROM NETWORK WHERE (TOSBits <> " & DeviceConstants.TOS_DUMMY & ")"
            Using Tbl As DataTable = FillDataTable("NETWORK", Sql)
                If (Tbl.Rows.Count = 1) Then Answer = CInt(Tbl.Rows(0).Item("TOSBits"))
            End Using

            Return Answer

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
            Return Answer
        End Try
    End Function

    ''' <summary>
    ''' Reads the requested groups of multicast settings when they are identical across all rows,
    ''' and copies them into NetRec. Only the fields of the requested groups are written. Every
    ''' other NetRec field keeps its existing value. A Nothing NetRec is given a new instance before
    ''' any check, so the caller always gets an object back.
    ''' </summary>
    Public Function Network_GetActiveGlobal(ByRef NetRec As dbNetwork, ByVal Items As List(Of NetAddrTypes)) As Boolean
        Dim Sql, Fields, TempFields As String
        Dim Index As Integer
        Dim Answer As Boolean = False

        Try
            'get the global Network table settings for the fields given as the return value of this function
            If (NetRec Is Nothing) Then NetRec = New dbNetwork

            If (Items Is Nothing OrElse Items.Count <= 0) Then Return False

            Fields = ""
            ' Each recognised type adds its columns to the list, and types with no Case (such as
            ' Unknown) add none. For example, {V1Ctl, Debug} produces "v1ctlport, v1mcast,
            ' debugport, debugsecport, debugmcast".
            For Index = 0 To Items.Count - 1
                TempFields = ""
                Select Case Items(Index)
                    Case NetAddrTypes.V1Ctl
                        TempFields &= "v1ctlport, v1mcast"
                    Case NetAddrTypes.V2Ctl
                        TempFields &= "v2ctlport, v2ctlmcast"
                    Case NetAddrTypes.V2Audio
                        TempFields &= "v2audioport, v2audiomcast"
                    Case NetAddrTypes.Setup
                        TempFields &= "setupport, secsetupport, RouterPort, setupmcast"
                    Case NetAddrTypes.Debug
                        TempFields &= "debugport, debugsecport, debugmcast"
                End Select
                If (Len(TempFields) > 0) Then
                    If (Len(Fields) = 0) Then
                        Fields = TempFields
                    Else
                        Fields &= ", " & TempFields
                    End If
                End If
            Next

            If (Len(Fields) > 0) Then
                ' DISTINCT over the chosen columns returns exactly one row only when all NETWORK
                ' rows agree on every one of them. Any disagreement, or an empty table, leaves
                ' Answer False and NetRec untouched.
                Sql = "SELECT DISTINCT " & Fields & " FROM NETWORK"
                Using Tbl As DataTable = FillDataTable("NETWORK", Sql)
                    'if we didn't get just one record everything wasn't not equal
                    If (Tbl.Rows.Count = 1) Then
                        Dim Row As DataRow = Tbl.Rows(0)
                        'everything is equal, save the value from the this record
                        If (Items.Contains(NetAddrTypes.V1Ctl)) Then
                            NetRec.V1CtlPort = CInt(Row.Item("v1ctlport"))
                            NetRec.V1Mcast = CStr(Row.Item("v1mcast"))
                        End If
                        If (Items.Contains(NetAddrTypes.V2Ctl)) Then
                            NetRec.V2CtlPort = CInt(Row.Item("v2ctlport"))
                            NetRec.V2CtlMcast = CStr(Row.Item("v2ctlmcast"))
                        End If
                        If (Items.Contains(NetAddrTypes.V2Audio)) Then
                            NetRec.V2AudioPort = CInt(Row.Item("v2audioport"))
                            NetRec.V2AudioMcast = CStr(Row.Item("v2audiomcast"))
                        End If
                        If (Items.Contains(NetAddrTypes.Setup)) Then
                            NetRec.SetupPort = CInt(Row.Item("setupport"))
                            NetRec.SecSetupPort = CInt(Row.Item("secsetupport"))
                            NetRec.RouterPort = CInt(Row.Item("RouterPort"))
                            NetRec.SetupMcast = CStr(Row.Item("setupmcast"))
                        End If
                        If (Items.Contains(NetAddrTypes.Debug)) Then
                            NetRec.DebugPort = CInt(Row.Item("debugport"))
                            NetRec.DebugSecPort = CInt(Row.Item("debugsecport"))
                            NetRec.DebugMcast = CStr(Row.Item("debugmcast"))
                        End If
                        Answer = True
                    End If
                End Using
            End If

            Return Answer

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
            Return Answer
        End Try
    End Function

    ''' <summary>
    ''' Chooses the address/port pair used by the most rows, so new settings join the largest
    ''' existing group. AddrField and PortField are spliced into the SQL as column names, so callers
    ''' must pass literal column names. The ByRef outputs change only when a row is found.
    ''' </summary>
    Private Function Network_GetAddressToUse(ByVal AddrField As String, ByVal PortField As String,
                                             ByRef MulticastAddr As String, ByRef MulticastPort As Integer) As Boolean
        Dim Sql As String
        Dim Row As DataRow
        Dim Answer As Boolean = False

        Try
            'try to find an address that's used by as many boxes as possible to reduce IGMP flooding
            Sql = "SELECT " & AddrField & ", " & PortField & ", COUNT(*) AS NumEntries FROM NETWORK " & _
                   "GROUP BY " & AddrField & ", " & PortField & " " & _
                   "ORDER BY COUNT(*) DESC, " & AddrField & ", " & PortField
            'save the first row, either the most used address or the first/lowest address/port
            Using Tbl As DataTable = FillDataTable("NETWORK", Sql)
                If (Tbl.Rows.Count > 0) Then
                    Row = Tbl.Rows(0)
                    MulticastAddr = CStr(Row.Item(AddrField))
                    MulticastPort = CInt(Row.Item(PortField))
                    Answer = True
                End If
            End Using

            Return Answer

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
            Return Answer
        End Try
    End Function

    ''' <summary>
    ''' Always leaves a usable audio pair in the ByRef arguments. The most common v2audio pair is
    ''' used when one is found. Otherwise, for an empty table or any exception, fixed fallback
    ''' values are used.
    ''' </summary>
    Public Sub Network_GetAudioAddrToUse(ByRef MulticastAddr As String, ByRef MulticastPort As Integer)
        Dim Found As Boolean = False

        Try
            'find a v2audio address/port to use
            Found = Network_GetAddressToUse("v2audiomcast", "v2audioport", MulticastAddr, MulticastPort)

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
        Finally
            'there was an error, so just return a value
            If (Found = False) Then
                MulticastAddr = "239.1.1.3"
                MulticastPort = 4098
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Does the same as Network_GetAudioAddrToUse but for the v2ctl columns, with its own fixed
    ''' fallback pair.
    ''' </summary>
    Public Sub Network_GetControlAddrToUse(ByRef MulticastAddr As String, ByRef MulticastPort As Integer)
        Dim Found As Boolean = False

        Try
            'find a v2status address/port to use
            Found = Network_GetAddressToUse("v2ctlmcast", "v2ctlport", MulticastAddr, MulticastPort)

        Catch excp As Exception
            Trace.WriteLine(excp.ToString)
        Finally
            'there was an error, so just return a value
            If (Found = False) Then
                MulticastAddr = "239.1.1.4"
                MulticastPort = 4099
            End If
        End Try
    End Sub

#End Region

End Class
