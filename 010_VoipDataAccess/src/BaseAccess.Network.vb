' Reads and writes per-device MQTT settings, the global network options, and per-device network
' rows in the database, all keyed by MacNum or, for the options, the first row of NETOPTIONS. Each
' public method builds a SQL string, then either runs it through PerformCommand or
' ExecuteIntQuery, or loads a DataTable with FillDataTable or a DbDataAdapter. Edits and inserts
' change the loaded rows and then hand the adapter and table to PerformUpdate, using commands made
' by a DbCommandBuilder. Failures are caught and written to Trace, and callers see them only as a
' False result. The private helpers map DeviceEnums network types to column names and copy a
' network row into a dbNetwork record.
Option Explicit On

Imports System.Collections.Generic
Imports Nortavio.Common
Imports System.Data
Imports System.Data.Common
Imports VoipDeviceInfo
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
    Inherits AccessHost


#Region "MQTT"
    ''' <summary>
    ''' Inserts or updates the single MQTT row for Rec.MacNum, using MacNum as the lookup key.
    ''' Returns True when the write path finishes without an exception, and False for a blank MacNum
    ''' or any caught error.
    ''' </summary>
    Public Function MQTT_AddEdit(ByVal Rec As dbMQTT) As Boolean
        Dim RetVal As Boolean = True
        AddTrace("Started MQTT_AddEdit")
        Try
            Dim TblName As String = "MQTT"

            'make sure the macnum is there, because it doesn't exist anywhere else
            If String.IsNullOrWhiteSpace(Rec.MacNum) Then
                ' A blank MacNum leaves early, before the Finished trace is written. No query is
                ' built or run.
                Return False
            End If

            'set up the add/edit query and table
            Dim SelStr As String = "SELECT * FROM MQTT WHERE " & _
                                        "(MacNum='" & MiscSupport.FixString(Rec.MacNum) & "')"
            Using dt As New DataTable(TblName)
                Dim AddRec As Boolean = False
                Dim dRow As DataRow

                'load up the table
                Using da As DbDataAdapter = GetDbDataAdapter(SelStr)
                    ' FillSchema comes before Fill so the table carries the source schema,
                    ' including key information. The command builder needs that key to generate
                    ' the update command for an existing row.
                    da.FillSchema(dt, SchemaType.Source)
                    da.Fill(dt)

                    'add/edit
                    If dt.Rows.Count = 0 Then
                        ' With no existing row, a new row is created and its key column is set
                        ' here. The row is only attached to the table just before the insert
                        ' command is requested.
                        AddRec = True
                        dRow = dt.NewRow
                        dRow.Item("MacNum") = Rec.MacNum
                    Else
                        dRow = dt.Rows(0)
                    End If

                    ' These assignments run for both the add and edit paths, so every MQTT column
                    ' is overwritten from Rec each time. Nothing is merged with the stored values.
                    dRow.Item("MQTTEnabled") = Rec.MQTTEnabled
                    dRow.Item("MQTTServer") = Rec.MQTTServer
                    dRow.Item("MQTTPort") = Rec.MQTTPort
                    dRow.Item("UserName") = Rec.UserName
                    dRow.Item("Passwd") = Rec.Passwd
                    dRow.Item("Topic") = Rec.Topic
                    dRow.Item("AreaID") = Rec.AreaID

                    'update the table back to disk
                    Using dbCmdBldr As DbCommandBuilder = GetDbCommandBuilder(da)
                        ' Only the command for the chosen path is requested: insert for a new row,
                        ' update for an existing one. For the new row, dt.Rows.Add must happen
                        ' before PerformUpdate so the row is in the Added state.
                        If AddRec = True Then
                            dt.Rows.Add(dRow)
                            da.InsertCommand = dbCmdBldr.GetInsertCommand
                        Else
                            da.UpdateCommand = dbCmdBldr.GetUpdateCommand
                        End If
                        PerformUpdate(da, dt)
                    End Using
                End Using
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            RetVal = False
        End Try
        AddTrace("Finished MQTT_AddEdit")
        Return RetVal
    End Function

    ''' <summary>
    ''' Copies MQTT values from SrcRec onto the existing MQTT row of the destination device, and
    ''' writes only when a column actually differs. RecsChanged reports whether a write was issued,
    ''' while the return value reports success.
    ''' </summary>
    Public Function MQTT_CopySettings(ByVal SrcRec As dbMQTT, _
                                     ByVal DestItem As CopyDestItem, _
                                     ByVal FeatSet As FeatureSet, _
                                     ByVal CopyItems As HashSet(Of DeviceEnums.ItemsToCopy), _
                                     ByRef RecsChanged As Boolean) As Boolean
        Try
            Dim RetVal As Boolean = True
            Dim SelStr As String
            AddTrace("Started MQTT_CopySettings")

            ' RecsChanged is reset before any validation, so a caller never sees a stale True from
            ' an earlier call.
            RecsChanged = False
            Dim MacNum As String = DestItem.MacNum
            Dim DevType = DestItem.DevType
            Dim VersObj = DestItem.VersObj
            Dim dt As DataTable
            Dim DestRow As DataRow

            ' A missing SrcRec, a Nothing CopyItems or an empty CopyItems all make the call fail
            ' with False, and no query is run.
            If RetVal = True Then
                If SrcRec Is Nothing Then
                    RetVal = False
                ElseIf CopyItems Is Nothing Then
                    RetVal = False
                ElseIf CopyItems.Count = 0 Then
                    RetVal = False
                End If
            End If

            'get the data
            If RetVal = True Then
                SelStr = "SELECT * FROM MQTT WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
                dt = New DataTable("MQTT")

                Using da As DbDataAdapter = GetDbDataAdapter(SelStr)
                    da.FillSchema(dt, SchemaType.Source)
                    da.Fill(dt)
                    ' No row is inserted when the destination device has no MQTT row. The method
                    ' returns False and leaves the database unchanged.
                    If dt.Rows.Count = 0 Then
                        RetVal = False
                    Else
                        DestRow = dt.Rows(0)
                    End If

                    '***************** copy records
                    If RetVal = True AndAlso CopyItems.Contains(DeviceEnums.ItemsToCopy.MQTT_Values) Then
                        '*************************** MQTT
                        If DestRow.Item("MQTTEnabled") <> SrcRec.MQTTEnabled Then
                            DestRow.Item("MQTTEnabled") = SrcRec.MQTTEnabled
                            RecsChanged = True
                        End If
                        If DestRow.Item("MQTTServer") <> SrcRec.MQTTServer Then
                            DestRow.Item("MQTTServer") = SrcRec.MQTTServer
                            RecsChanged = True
                        End If
                        If DestRow.Item("MQTTPort") <> SrcRec.MQTTPort Then
                            DestRow.Item("MQTTPort") = SrcRec.MQTTPort
                            RecsChanged = True
                        End If
                        If DestRow.Item("UserName") <> SrcRec.UserName Then
                            DestRow.Item("UserName") = SrcRec.UserName
                            RecsChanged = True
                        End If
                        ' Passwd is compared with StrComp in Binary mode. A password that differs
                        ' only in letter case is therefore treated as changed and copied.
                        If StrComp(CStr(DestRow.Item("Passwd")), SrcRec.Passwd, CompareMethod.Binary) <> 0 Then
                            DestRow.Item("Passwd") = SrcRec.Passwd
                            RecsChanged = True
                        End If
                        If DestRow.Item("Topic") <> SrcRec.Topic Then
                            DestRow.Item("Topic") = SrcRec.Topic
                            RecsChanged = True
                        End If
                        If DestRow.Item("AreaID") <> SrcRec.AreaID Then
                            DestRow.Item("AreaID") = SrcRec.AreaID
                            RecsChanged = True
                        End If
                    End If

                    'update the tables back to disk
                    If RecsChanged = True Then
                        Using dbCmdBldr As DbCommandBuilder = GetDbCommandBuilder(da)
                            da.UpdateCommand = dbCmdBldr.GetUpdateCommand
                            PerformUpdate(da, dt)
                        End Using
                    End If
                End Using
            End If
            AddTrace("Finished MQTT_CopySettings")
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        ' This return is reached only after an exception has been caught and traced.
        Return False
    End Function

    ''' <summary>
    ''' Deletes the MQTT row or rows for MacNum. The method returns True whenever the command runs
    ''' without an exception, even if nothing matched. RecsChanged tells the caller whether any row
    ''' was actually removed.
    ''' </summary>
    Public Function MQTT_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            Dim RetVal As Boolean = True
            Dim SqlStr As String
            AddTrace("Started MQTT_Delete")

            RecsChanged = False

            SqlStr = "DELETE FROM MQTT WHERE (MacNum='" & MiscSupport.FixString(MacNum) & "')"
            ' PerformCommand's result is compared against zero. Any positive result sets
            ' RecsChanged, while zero leaves it False.
            If PerformCommand(SqlStr) > 0 Then RecsChanged = True

            AddTrace("Finished MQTT_Delete")
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Reports whether at least one MQTT row exists for MacNum, based on a COUNT query. An
    ''' exception also yields False, so a failed query looks the same as a missing row.
    ''' </summary>
    Public Function MQTT_Exists(ByVal MacNum As String) As Boolean
        Dim RetVal As Boolean = False
        AddTrace("Started MQTT_Exists")
        Try
            'set up the query
            Dim SqlStr As String = "SELECT COUNT(*) FROM MQTT WHERE " & _
            "(MacNum='" & MiscSupport.FixString(MacNum) & "')"

            If ExecuteIntQuery(SqlStr) > 0 Then RetVal = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        AddTrace("Finished MQTT_Exists")
        Return RetVal
    End Function

    ''' <summary>
    ''' Loads the first MQTT row for MacNum into a new dbMQTT passed back through Rec. It returns
    ''' True only when a row was found and every column converted.
    ''' </summary>
    Public Function MQTT_GetItem(ByVal MacNum As String, _
                                 ByRef Rec As dbMQTT) As Boolean
        Dim RetVal As Boolean = False
        AddTrace("Started Section_GetItem")
        Try
            'set up the query and table
            Dim QueryStr As String = "SELECT * FROM MQTT WHERE " & _
                "(MacNum='" & MiscSupport.FixString(MacNum) & "')"

            ' When no row matches, Rec is left as the caller passed it and the method returns
            ' False.
            Using dt As DataTable = FillDataTable("MQTT", QueryStr)
                'check that it loaded
                If dt.Rows.Count > 0 Then
                    Dim dRow As DataRow = dt.Rows(0)

                    'populate 
                    Rec = New dbMQTT
                    Rec.MacNum = CStr(dRow.Item("MacNum"))
                    Rec.MQTTEnabled = CBool(dRow.Item("MQTTEnabled"))
                    Rec.MQTTServer = CStr(dRow.Item("MQTTServer"))
                    Rec.MQTTPort = CInt(dRow.Item("MQTTPort"))
                    Rec.UserName = CStr(dRow.Item("UserName"))
                    Rec.Passwd = CStr(dRow.Item("Passwd"))
                    Rec.Topic = CStr(dRow.Item("Topic"))
                    Rec.AreaID = CStr(dRow.Item("AreaID"))
                    RetVal = True
                End If
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        AddTrace("Finished Section_GetItem")
        Return RetVal
    End Function

#End Region


#Region "NetOptions"
    ''' <summary>
    ''' Fills NetRec from the first row of NETOPTIONS, which is read as one shared settings row
    ''' rather than per device. RetVal starts as False, so an empty table leaves NetRec untouched
    ''' and returns False.
    ''' </summary>
    Public Function NetOptions_GetOptions(ByRef NetRec As dbNetOption) As Boolean
        Dim RetVal As Boolean
        AddTrace("Started NetOptions_GetOptions")

        Try
            Dim SqlStr As String = "SELECT * FROM NETOPTIONS"
            Using dt As DataTable = FillDataTable("NETOPTIONS", SqlStr)
                If dt.Rows.Count > 0 Then
                    Dim dRow As DataRow = dt.Rows(0)
                    NetRec = New dbNetOption
                    ' Each column goes through a strict conversion (CInt, CStr, CBool or CByte). A
                    ' NULL or out-of-range value, such as a TTL above 255 for CByte, throws and
                    ' ends in the catch, so the method returns False.
                    NetRec.NetworkPort = CInt(dRow.Item("NetworkPort"))
                    NetRec.ControlAddress = CStr(dRow.Item("ControlAddress"))
                    NetRec.MulticastScan = CBool(dRow.Item("MulticastScan"))
                    NetRec.TTL = CByte(dRow.Item("TTL"))
                    NetRec.MaxThreads = CInt(dRow.Item("MaxThreads"))
                    NetRec.FTPMode = CInt(dRow.Item("FTPMode"))
                    NetRec.SecNetworkPort = CInt(dRow.Item("SecNetworkPort"))
                    NetRec.IncSecPort = CBool(dRow.Item("IncSecPort"))
                    NetRec.DebugMcast = CStr(dRow.Item("debugmcast"))
                    NetRec.DebugPort = CInt(dRow.Item("debugport"))
                    NetRec.RouterPort = CInt(dRow.Item("RouterPort"))
                    NetRec.IncRouterPort = CBool(dRow.Item("IncRouterPort"))
                    NetRec.FTPConnectSeconds = CInt(dRow.Item("FTPConnectSeconds"))
                    NetRec.SSHConnectSeconds = CInt(dRow.Item("SSHConnectSeconds"))
                    NetRec.SCPConnectSeconds = CInt(dRow.Item("SCPConnectSeconds"))
                    NetRec.SFTPConnectSeconds = CInt(dRow.Item("SFTPConnectSeconds"))
                    RetVal = True
                End If
            End Using

            AddTrace("Finished NetOptions_GetOptions")
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Writes every NETOPTIONS column from NetRec in a single UPDATE. The statement has no WHERE
    ''' clause, so it applies to all rows in the table. The method returns True when at least one
    ''' row was affected, and a table with no rows gives False.
    ''' </summary>
    Public Function NetOptions_Update(ByVal NetRec As dbNetOption) As Boolean
        Dim RetVal As Boolean = False
        Try
            'build the whole update statement
            Dim SqlStr As String = "UPDATE NETOPTIONS SET " & _
                      "NetworkPort=" & CStr(NetRec.NetworkPort) & ", " & _
                      "ControlAddress='" & MiscSupport.FixString(NetRec.ControlAddress) & "', " & _
                      "TTL=" & CStr(NetRec.TTL) & ", " & _
                      "MulticastScan=" & MiscSupport.FixBool(NetRec.MulticastScan) & ", " & _
                      "MaxThreads=" & CStr(NetRec.MaxThreads) & ", " & _
                      "FTPMode=" & CStr(NetRec.FTPMode) & ", " & _
                      "SecNetworkPort=" & CStr(NetRec.SecNetworkPort) & ", " & _
                      "IncSecPort=" & MiscSupport.FixBool(NetRec.IncSecPort) & ", " & _
                      "debugmcast='" & MiscSupport.FixString(NetRec.DebugMcast) & "', " & _
                      "debugport=" & CStr(NetRec.DebugPort) & ", " & _
                      "RouterPort=" & CStr(NetRec.RouterPort) & ", " & _
                      "IncRouterPort=" & MiscSupport.FixBool(NetRec.IncRouterPort) & ", " & _
                      "FTPConnectSeconds=" & CStr(NetRec.FTPConnectSeconds) & ", " & _
                      "SSHConnectSeconds=" & CStr(NetRec.SSHConnectSeconds) & ", " & _
                      "SCPConnectSeconds=" & CStr(NetRec.SCPConnectSeconds) & ", " & _
                      "SFTPConnectSeconds=" & CStr(NetRec.SFTPConnectSeconds)

            'and update the table
            If PerformCommand(SqlStr) > 0 Then RetVal = True
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Sets only FTPConnectSeconds on all NETOPTIONS rows and leaves the other options alone. It
    ''' returns True when at least one row changed. After an exception the function ends without a
    ''' Return, so it yields the Boolean default of False.
    ''' </summary>
    Public Function NetOptions_UpdateFTPTimeout(ByVal TimeoutVal As Int32) As Boolean
        Try
            Dim RetVal As Boolean = False
            Dim SqlStr As String = "UPDATE NETOPTIONS SET " & _
                      "FTPConnectSeconds=" & CStr(TimeoutVal)

            If PerformCommand(SqlStr) > 0 Then RetVal = True
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as the FTP timeout update, but for SCPConnectSeconds. An exception
    ''' likewise ends in the default False result.
    ''' </summary>
    Public Function NetOptions_UpdateSCPTimeout(ByVal TimeoutVal As Int32) As Boolean
        Try
            Dim RetVal As Boolean = False
            Dim SqlStr As String = "UPDATE NETOPTIONS SET " & _
                      "SCPConnectSeconds=" & CStr(TimeoutVal)

            If PerformCommand(SqlStr) > 0 Then RetVal = True
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as the FTP timeout update, but for SFTPConnectSeconds. An exception
    ''' likewise ends in the default False result.
    ''' </summary>
    Public Function NetOptions_UpdateSFTPTimeout(ByVal TimeoutVal As Int32) As Boolean
        Try
            Dim RetVal As Boolean = False
            Dim SqlStr As String = "UPDATE NETOPTIONS SET " & _
                      "SFTPConnectSeconds=" & CStr(TimeoutVal)

            If PerformCommand(SqlStr) > 0 Then RetVal = True
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as the FTP timeout update, but for SSHConnectSeconds. An exception
    ''' likewise ends in the default False result.
    ''' </summary>
    Public Function NetOptions_UpdateSSHTimeout(ByVal TimeoutVal As Int32) As Boolean
        Try
            Dim RetVal As Boolean = False
            Dim SqlStr As String = "UPDATE NETOPTIONS SET " & _
                      "SSHConnectSeconds=" & CStr(TimeoutVal)

            If PerformCommand(SqlStr) > 0 Then RetVal = True
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Maps a multicast address type to its column name. Debug maps to debugmcast, the same column
    ''' name that NetOptions reads and writes.
    ''' </summary>
    Private Function Network_GetAddrField(ByVal AddrType As DeviceEnums.NetAddrTypes) As String
        Try
            Dim RetVal As String = ""
            ' Any AddrType without a matching Case falls through and returns an empty string.
            ' Callers must treat an empty string as meaning no column.
            Select Case AddrType
                Case DeviceEnums.NetAddrTypes.V1Ctl
                    RetVal = "v1mcast"
                Case DeviceEnums.NetAddrTypes.V2Ctl
                    RetVal = "v2ctlmcast"
                Case DeviceEnums.NetAddrTypes.V2Audio
                    RetVal = "v2audiomcast"
                Case DeviceEnums.NetAddrTypes.Setup
                    RetVal = "setupmcast"
                Case DeviceEnums.NetAddrTypes.Debug
                    RetVal = "debugmcast"
            End Select
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Maps a port type to its column name, with an empty string for any value not listed. All
    ''' names are lower case except RouterPort, which keeps the mixed case used elsewhere in this
    ''' file.
    ''' </summary>
    Private Function Network_GetPortField(ByVal PortType As DeviceEnums.NetPortTypes) As String
        Try
            Dim RetVal As String = ""
            Select Case PortType
                Case DeviceEnums.NetPortTypes.V1CtlPort
                    RetVal = "v1ctlport"
                Case DeviceEnums.NetPortTypes.V2CtlPort
                    RetVal = "v2ctlport"
                Case DeviceEnums.NetPortTypes.V2AudioPort
                    RetVal = "v2audioport"
                Case DeviceEnums.NetPortTypes.SetupPort
                    RetVal = "setupport"
                Case DeviceEnums.NetPortTypes.SecSetupPort
                    RetVal = "secsetupport"
                Case DeviceEnums.NetPortTypes.DebugPort
                    RetVal = "debugport"
                Case DeviceEnums.NetPortTypes.DebugSecPort
                    RetVal = "debugsecport"
                Case DeviceEnums.NetPortTypes.RouterPort
                    RetVal = "RouterPort"
            End Select
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Copies every network column of dbRow into the caller's existing NetRec object rather than
    ''' creating a new one. It returns False without changing anything when either argument is
    ''' Nothing.
    ''' </summary>
    Private Function Network_GetRowValues(ByRef dbRow As DataRow, ByRef NetRec As DataItems.dbNetwork) As Boolean
        Try
            Dim RetVal As Boolean = False

            ' The column names read here match the ones Network_GetAddrField and
            ' Network_GetPortField return, such as v2ctlmcast and debugsecport. Any rename must be
            ' made in all three places.
            If dbRow IsNot Nothing And NetRec IsNot Nothing Then
                ' If any conversion throws, for example on a DBNull value, the fields assigned
                ' before it keep their new values. The catch then returns False, so NetRec can be
                ' left partly updated.
                NetRec.MacNum = CStr(dbRow.Item("MacNum"))
                NetRec.OrigDHCP = CBool(dbRow.Item("OrigDHCP"))
                NetRec.FileDHCP = CBool(dbRow.Item("FileDHCP"))
                NetRec.EditDHCP = CBool(dbRow.Item("EditDHCP"))
                NetRec.FileIP = CStr(dbRow.Item("FileIP"))
                NetRec.EditIP = CStr(dbRow.Item("EditIP"))
                NetRec.NetMask = CStr(dbRow.Item("netmask"))
                NetRec.Gateway = CStr(dbRow.Item("gateway"))
                NetRec.SysLogD = CBool(dbRow.Item("syslogd"))
                NetRec.SysLogDIP = CStr(dbRow.Item("syslogdip"))
                NetRec.SysLogDPort = CInt(dbRow.Item("syslogdport"))
                NetRec.SyslogDTransport = CInt(dbRow.Item("syslogdtransport"))
                NetRec.V1CtlPort = CInt(dbRow.Item("v1ctlport"))
                NetRec.V1Mcast = CStr(dbRow.Item("v1mcast"))
                NetRec.V2CtlPort = CInt(dbRow.Item("v2ctlport"))
                NetRec.V2CtlMcast = CStr(dbRow.Item("v2ctlmcast"))
                NetRec.V2AudioPort = CInt(dbRow.Item("v2audioport"))
                NetRec.V2AudioMcast = CStr(dbRow.Item("v2audiomcast"))
                NetRec.SetupPort = CInt(dbRow.Item("setupport"))
                NetRec.SecSetupPort = CInt(dbRow.Item("secsetupport"))
                NetRec.RouterPort = CInt(dbRow.Item("RouterPort"))
                NetRec.SetupMcast = CStr(dbRow.Item("setupmcast"))
                NetRec.DNS1 = CStr(dbRow.Item("DNS1"))
                NetRec.DNS2 = CStr(dbRow.Item("DNS2"))
                NetRec.TimeServer = CStr(dbRow.Item("TimeServer"))
                NetRec.Beacon = CBool(dbRow.Item("Beacon"))
                NetRec.TOSBits = CInt(dbRow.Item("TOSBits"))
                NetRec.StunServer = CStr(dbRow.Item("StunServer"))
                NetRec.DebugMcast = CStr(dbRow.Item("debugmcast"))
                NetRec.DebugPort = CInt(dbRow.Item("debugport"))
                NetRec.DebugSecPort = CInt(dbRow.Item("debugsecport"))
                NetRec.SIPExternIP = CStr(dbRow.Item("SIPExternIP"))
                NetRec.DHCPTimeout = CInt(dbRow.Item("DHCPTimeout"))
                NetRec.DefaultIP = CStr(dbRow.Item("DefaultIP"))
                NetRec.DefaultNM = CStr(dbRow.Item("DefaultNM"))
                NetRec.DefaultGW = CStr(dbRow.Item("DefaultGW"))
                NetRec.LLMNR = CBool(dbRow.Item("LLMNR"))
                NetRec.NtpOrder = CInt(dbRow.Item("NtpOrder"))
                NetRec.HttpsDefault = CBool(dbRow.Item("HttpsDefault"))
                NetRec.HttpsFlag = CBool(dbRow.Item("HttpsFlag"))
                NetRec.HttpsOnly = CBool(dbRow.Item("HttpsOnly"))
                RetVal = True
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

End Class
