' Data access for three tables keyed by a device MacNum: ADMINPROPS, ADVNETWORK and BOXLIST. Each
' method builds SQL text and runs it through helpers inherited from AccessHost, such as
' PerformCommand, FillDataTable, GetDbDataAdapter and PerformUpdate. Every public method catches
' exceptions, writes them to Trace and reports failure as a False result, while ByRef flags or
' records carry the data or say whether rows changed. BOXLIST holds rows under MacNum
' '00-00-00-00-00-00', which every BoxList_Get query returns for any device, plus rows under a
' device's own MacNum. BoxList_AddOnLoad writes both kinds of row, and the read methods merge them
' per ItemMac so the device's own row wins.
#Region "Imports statements"

Imports System.Data.Common

Imports VoipDataAccess.DataItems.Enums
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataSupport.MiscSupport

#End Region ' Imports statements

Partial Public Class BaseAccess
    Inherits AccessHost
    ''' <summary>
    ''' Indexed by device type in BoxList_AddOnLoad to decide whether IP address differences count
    ''' as a change for a given firmware version.
    ''' </summary>
    Protected DEVINFO As VoipDeviceInfo.DeviceInfo

#Region "Private variables"
#End Region ' Private variables

#Region "Public methods placed in alphabetical order by functional group"

#Region "ADMINPROPS table methods"
    ' Connect: ADMINPROPS - Physical DB table name 
    Public Function AdminProps_AddEdit(ByVal PropsRec As DataItems.dbAdminProps) As Boolean
        ' Insert-or-update through a DataAdapter and DbCommandBuilder rather than hand-built
        ' INSERT/UPDATE text; the result is True whenever no exception occurs, whatever
        ' PerformUpdate did.
        Try
            Dim RetVal As Boolean = True
            Dim SqlStr As String
            Dim IsAdd As Boolean
            ' An empty MacNum is rejected before any query, so no row with a blank key can be
            ' added.
            If Len(PropsRec.MacNum) = 0 Then
                Return False
            End If
            ' Build the query string
            SqlStr = "SELECT * FROM ADMINPROPS WHERE " & _
                "(MacNum='" & FixString(PropsRec.MacNum) & "')"
            Using DetTable As New DataTable("ADMINPROPS")
                Using DetAdp As DbDataAdapter = GetDbDataAdapter(SqlStr)
                    ' FillSchema runs before Fill so the table carries the source key and column
                    ' info; the command builder needs that to generate the insert or update
                    ' command below.
                    DetAdp.FillSchema(DetTable, SchemaType.Source)
                    DetAdp.Fill(DetTable)
                    Dim dr As DataRow
                    ' Zero rows means insert a new row keyed by MacNum; otherwise the first
                    ' matching row is edited in place and its MacNum is left as it is.
                    If DetTable.Rows.Count = 0 Then
                        ' Rec is missing so add it
                        IsAdd = True
                        dr = DetTable.NewRow
                        dr("MacNum") = PropsRec.MacNum
                    Else
                        ' Rec XIST so edit it
                        dr = DetTable.Rows(0)
                    End If
                    dr("RingbackTimeout") = PropsRec.RingbackTimeout
                    dr("CodecType") = PropsRec.CodecType
                    ' Only the command for the chosen case is generated; the new row is attached
                    ' to the table here, just before the insert command is built, so PerformUpdate
                    ' sees it as an added row.
                    Using bld As DbCommandBuilder = GetDbCommandBuilder(DetAdp)
                        If IsAdd Then
                            DetTable.Rows.Add(dr)
                            DetAdp.InsertCommand = bld.GetInsertCommand
                        Else
                            DetAdp.UpdateCommand = bld.GetUpdateCommand
                        End If
                        PerformUpdate(DetAdp, DetTable)
                    End Using ' bld
                End Using ' DetAdp
            End Using ' DetTable
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns True and replaces PropsRec with a new record only when a row matches; with no match
    ''' PropsRec is left untouched and the result is False.
    ''' </summary>
    Public Function AdminProps_GetItem(ByVal MacNum As String, _
     ByRef PropsRec As DataItems.dbAdminProps) As Boolean
        Dim RetVal As Boolean
        Try
            Dim SqlStr As String
            RetVal = False
            SqlStr = "SELECT * FROM ADMINPROPS WHERE " & _
               "(MacNum='" & FixString(MacNum) & "')"
            Using DetTable As DataTable = FillDataTable("ADMINPROPS", SqlStr)
                If DetTable.Rows.Count > 0 Then
                    'Rec XIST - so fill the user's data items with the requested info
                    Dim dr As DataRow = DetTable.Rows(0)
                    ' A DBNull in any column makes CType throw, which the Catch turns into a False
                    ' result even though PropsRec may already have been replaced.
                    PropsRec = New DataItems.dbAdminProps
                    PropsRec.MacNum = CType(dr("MacNum"), String)
                    PropsRec.RingbackTimeout = CType(dr("RingbackTimeout"), Integer)
                    PropsRec.CodecType = CType(dr("CodecType"), Integer)
                    RetVal = True
                End If
            End Using ' DetTable
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function
    ''' <summary>
    ''' Forces the device's CodecType back to G711 in one UPDATE statement; RecsChanged reports
    ''' whether the database said any row was affected.
    ''' </summary>
    Public Function AdminProps_ResetBadCodec(ByVal MacNum As String, _
     ByVal ValidCodecs As List(Of VoipDeviceInfo.DeviceEnums.Codecs), _
     ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            Dim UpdtStr As String = "UPDATE ADMINPROPS " & _
                "SET CodecType=" & CInt(VoipDeviceInfo.DeviceEnums.Codecs.G711) & _
                " WHERE (MacNum='" & FixString(MacNum) & "')"
            ' With a null or empty ValidCodecs the update matches on MacNum alone, so the codec is
            ' reset unconditionally. Otherwise a CodecType condition built from the list's integer
            ' values is ANDed onto the WHERE clause.
            If ValidCodecs IsNot Nothing AndAlso ValidCodecs.Count > 0 Then
                Dim condCodecType As String = _
                    Build_FieldMatchCond("CodecType", _
                    ValidCodecs.ConvertAll(Of Integer)(Function(value As VoipDeviceInfo.DeviceEnums.Codecs) _
                        CInt(value)), False)
                UpdtStr &= " AND " & condCodecType
            End If
            If PerformCommand(UpdtStr) > 0 Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The extra CodecType &lt;&gt; condition means a row already holding the value is not touched.
    ''' For example, with CodecType already 2, setting 2 affects 0 rows and RecsChanged stays False,
    ''' while setting 3 affects 1 row and sets it True.
    ''' </summary>
    Public Function AdminProps_SetCodecType(ByVal MacNum As String, ByVal CodecType As Integer, _
     ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            Dim UpdtStr As String = "UPDATE ADMINPROPS " & _
                "SET CodecType=" & CStr(CodecType) & _
                " WHERE (MacNum='" & FixString(MacNum) & "')" & _
                " AND (CodecType <> " & CStr(CodecType) & ")"
            If PerformCommand(UpdtStr) > 0 Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
#End Region ' ADMINPROPS table methods

#Region "ADVNETWORK table methods"
    ' Connect: ADVNETWORK - Physical DB table name 
    Public Function AdvNetwork_Add(ByVal NetRec As DataItems.dbAdvNetwork) As Boolean
        Dim RetVal As Boolean
        Try
            RetVal = False
            Dim SqlStr As String = "INSERT INTO ADVNETWORK " & _
                "([MacNum], " & _
                "[MultiCtlMethod], [MulticastArps], [SubnetArps]) VALUES (" & _
                "'" & FixString(NetRec.MacNum) & "', " & _
                "'" & FixString(NetRec.MultiCtlMethod) & "', " & _
                FixBool(NetRec.MulticastArps) & ", " & _
                FixBool(NetRec.SubnetArps) & _
                ")"
            ' Success requires exactly one affected row; any other count returns False without
            ' raising.
            If PerformCommand(SqlStr) = 1 Then
                RetVal = True
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function
    ''' <summary>
    ''' Returns True even when nothing matched; callers use RecsChanged to learn whether a row was
    ''' actually removed.
    ''' </summary>
    Public Function AdvNetwork_Delete(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            Dim SqlStr As String = "DELETE FROM ADVNETWORK " & _
                "WHERE (MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(SqlStr) > 0 Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The record is the first parameter here, unlike AdminProps_GetItem. NetRec is replaced only
    ''' when a row exists, and a DBNull column makes the conversion throw and the result False.
    ''' </summary>
    Public Function AdvNetwork_GetItem(ByRef NetRec As DataItems.dbAdvNetwork, ByVal MacNum As String) As Boolean
        Dim RetVal As Boolean
        Try
            Dim SqlStr As String = "SELECT * FROM ADVNETWORK " & _
                "WHERE (MacNum='" & FixString(MacNum) & "')"
            Using dt As DataTable = FillDataTable("ADVNETWORK", SqlStr)
                If dt.Rows.Count > 0 Then
                    Dim dr As DataRow = dt.Rows(0)
                    NetRec = New DataItems.dbAdvNetwork
                    NetRec.MacNum = CType(dr.Item("MacNum"), String)
                    NetRec.MultiCtlMethod = CType(dr.Item("MultiCtlMethod"), String)
                    NetRec.MulticastArps = CType(dr.Item("MulticastArps"), Boolean)
                    NetRec.SubnetArps = CType(dr.Item("SubnetArps"), Boolean)
                    RetVal = True
                End If
            End Using ' dt
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function
    ''' <summary>
    ''' Update-or-insert: the UPDATE is tried first, and a count of 0 falls through to
    ''' AdvNetwork_Add with the same record.
    ''' </summary>
    Public Function AdvNetwork_Update(ByVal NetRec As DataItems.dbAdvNetwork) As Boolean
        Dim RetVal As Boolean
        Try
            RetVal = False
            Dim SqlStr As String = "UPDATE ADVNETWORK SET " & _
                "MultiCtlMethod='" & FixString(NetRec.MultiCtlMethod) & "'" & _
                ", MulticastArps=" & FixBool(NetRec.MulticastArps) & _
                ", SubnetArps=" & FixBool(NetRec.SubnetArps) & _
                " WHERE (MacNum='" & FixString(NetRec.MacNum) & "')"
            Dim RecsChanged As Integer = PerformCommand(SqlStr)
            ' Only 1 or 0 affected rows lead to success; a count above 1 leaves RetVal False even
            ' though the rows were updated.
            If RecsChanged = 1 Then
                'Rec edited just fine
                RetVal = True
            ElseIf RecsChanged = 0 Then
                'Rec doesn't XIST - ADD it to DB table
                If AdvNetwork_Add(NetRec) Then
                    RetVal = True
                End If
            End If
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function
#End Region ' ADVNETWORK table methods

#Region "BOXLIST table methods"
    ' Connect: BOXLIST - Physical DB table name 
    Public Function BoxList_AddOnLoad(ByVal MacNum As String, ByVal DevType As Integer, _
     ByVal VersObj As Version, _
     ByVal ListRecs As List(Of DataItems.dbBoxList), ByRef NeedsUpdate As Boolean) As Boolean
        Dim RetVal As Boolean
        Dim rct As Integer
        Try
            RetVal = False
            NeedsUpdate = False
            ' sct counts device rows added, act counts rows added under MacNum
            ' '00-00-00-00-00-00', and ect is how many such rows already existed before this call.
            Dim sct As Integer = 0 ' updated rec count
            Dim act As Integer = 0 ' added rec count
            Dim ect As Integer = 0 ' existing rec count
            ' When the device type and version support the feature, a different IPAddr also counts
            ' as a change; otherwise only type, channels, software version and name are compared.
            Dim chkIP As Boolean = DEVINFO(DevType).BoxListIP.HasFeature(VersObj)
            ' Two-part key for Rows.Find, in MacNum, ItemMac order; it depends on FillSchema
            ' having set that primary key on the table.
            Dim exists(1) As Object
            Dim SqlStr As String = "DELETE FROM BOXLIST WHERE " & _
                "MacNum='" & FixString(MacNum) & "'"
            ' Clearing this device's rows first means every device row is rebuilt from the current
            ' list, and an item that now matches the common row leaves no device row behind.
            PerformCommand(SqlStr)
            SqlStr = "SELECT * FROM BOXLIST WHERE " & _
                "MacNum='00-00-00-00-00-00'"
            Using DetTable As New DataTable("BOXLIST")
                Using DetAdp As DbDataAdapter = GetDbDataAdapter(SqlStr)
                    DetAdp.FillSchema(DetTable, SchemaType.Source)
                    DetAdp.Fill(DetTable)
                    ect = DetTable.Rows.Count
                    ' A null or empty list writes nothing; it only flags NeedsUpdate if rows under
                    ' MacNum '00-00-00-00-00-00' already exist.
                    If ListRecs Is Nothing Then
                        RetVal = True
                    ElseIf ListRecs.Count = 0 Then
                        RetVal = True
                    End If
                    If RetVal Then
                        If ect > 0 Then
                            NeedsUpdate = True
                        End If
                    Else
                        For rct = 0 To ListRecs.Count - 1
                            Dim bItemUpd As Boolean = False
                            Dim ListRec As DataItems.dbBoxList = ListRecs.Item(rct)
                            exists(0) = "00-00-00-00-00-00"
                            exists(1) = ListRec.ItemMac
                            Dim DetRow As DataRow = DetTable.Rows.Find(exists)
                            ' An unknown ItemMac becomes a new row under MacNum
                            ' '00-00-00-00-00-00', which every device's BoxList_Get queries will
                            ' then return.
                            If DetRow Is Nothing Then
                                DetRow = DetTable.NewRow
                                DetRow("MacNum") = "00-00-00-00-00-00"
                                DetRow("ItemMac") = ListRec.ItemMac
                                DetRow("BoxName") = ListRec.BoxName
                                DetRow("DevType") = ListRec.DevType
                                DetRow("Channels") = ListRec.Channels
                                DetRow("SoftwareMajor") = ListRec.SoftwareMajor
                                DetRow("SoftwareMinor") = ListRec.SoftwareMinor
                                DetRow("IPAddr") = ListRec.IPAddr
                                DetTable.Rows.Add(DetRow)
                                act += 1
                            Else
                                ' An existing row is never modified here. A difference is recorded
                                ' instead as a row under this device's MacNum, which the read
                                ' methods prefer for that ItemMac.
                                If (DetRow("DevType") <> ListRec.DevType Or _
                                 DetRow("Channels") <> ListRec.Channels Or _
                                 DetRow("SoftwareMajor") <> ListRec.SoftwareMajor Or _
                                 DetRow("SoftwareMinor") <> ListRec.SoftwareMinor Or _
                                 StrComp(CType(DetRow("BoxName"), String), ListRec.BoxName) <> 0) Then
                                    bItemUpd = True
                                ElseIf chkIP Then
                                    If DetRow("IPAddr") <> ListRec.IPAddr Then
                                        bItemUpd = True
                                    End If
                                End If
                                If bItemUpd Then
                                    ' create the detail record (for specific device)
                                    exists(0) = MacNum
                                    exists(1) = ListRec.ItemMac
                                    ' The search is against the in-memory table, so the device row
                                    ' is added only once even if the list repeats an ItemMac.
                                    DetRow = DetTable.Rows.Find(exists)
                                    If DetRow Is Nothing Then
                                        DetRow = DetTable.NewRow
                                        DetRow("MacNum") = MacNum
                                        DetRow("ItemMac") = ListRec.ItemMac
                                        DetRow("BoxName") = ListRec.BoxName
                                        DetRow("DevType") = ListRec.DevType
                                        DetRow("Channels") = ListRec.Channels
                                        DetRow("SoftwareMajor") = ListRec.SoftwareMajor
                                        DetRow("SoftwareMinor") = ListRec.SoftwareMinor
                                        DetRow("IPAddr") = ListRec.IPAddr
                                        DetTable.Rows.Add(DetRow)
                                        sct += 1
                                    End If
                                End If
                            End If
                        Next rct
                        ' Only an insert command is built, so only rows added in the loop are
                        ' written; rows that were only read are not touched.
                        If act > 0 Or sct > 0 Then
                            Using bld As DbCommandBuilder = GetDbCommandBuilder(DetAdp)
                                DetAdp.InsertCommand = bld.GetInsertCommand
                                PerformUpdate(DetAdp, DetTable)
                            End Using ' bld
                        End If
                        ' For example, with 3 existing rows and a list of 4 of which 1 is new, 3 +
                        ' 1 = 4 and no flag is set. With the same 3 rows and a list of 2 known
                        ' items, 3 + 0 differs from 2, so NeedsUpdate is set.
                        If ect > 0 AndAlso (ect + act) <> ListRecs.Count Then
                            NeedsUpdate = True
                        End If
                        RetVal = True
                        ' New shared rows affect every device, so boxes are flagged for a
                        ' BoxList update. Rows added only for this device do not set the flag.
                        If act > 0 Then
                            Boxes_SetUpdateRequiredForDevCondition(VoipDeviceInfo.DeviceEnums.DevConditionTypes.BoxList)
                        End If
                    End If ' If RetVal Else
                End Using ' DetAdp
            End Using ' DetTable
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function
    ''' <summary>
    ''' Deletes by ItemMac, so it removes every row for that item: the one under MacNum
    ''' '00-00-00-00-00-00' and any device-specific ones.
    ''' </summary>
    Public Function BoxList_DeleteItems(ByVal ItemMac As String, ByRef RecsRemoved As Boolean) As Boolean
        Try
            RecsRemoved = False
            Dim SqlStr As String = "DELETE FROM BOXLIST " & _
                "WHERE ItemMac='" & FixString(ItemMac) & "'"
            If PerformCommand(SqlStr) > 0 Then
                RecsRemoved = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes only rows keyed by this device's MacNum, so the rows under MacNum
    ''' '00-00-00-00-00-00' stay.
    ''' </summary>
    Public Function BoxList_DeleteFromDevice(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False
            Dim SqlStr As String = _
             "DELETE FROM BOXLIST " & _
             "WHERE (MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(SqlStr) > 0 Then
                RecsChanged = True
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds an ItemMac to channel-count map in which this device's own row overrides the row
    ''' under MacNum '00-00-00-00-00-00'. The first row seen for an ItemMac is stored, and a later
    ''' row replaces it only if it belongs to MacNum, so the device's value wins whichever order the
    ''' two rows arrive in.
    ''' </summary>
    Public Function BoxList_GetChannelCounts(ByVal MacNum As String, _
     ByRef ChannelCounts As Dictionary(Of String, Integer)) As Boolean
        Dim RetVal As Boolean
        Try
            RetVal = False
            ChannelCounts = New Dictionary(Of String, Integer)
            Dim SqlStr As String = "SELECT * FROM BOXLIST " & _
                "WHERE (MacNum='00-00-00-00-00-00') " & _
                "OR (MacNum='" & FixString(MacNum) & "') " & _
                "ORDER BY ItemMac, MacNum DESC"
            Using DetTable As DataTable = FillDataTable("BOXLIST", SqlStr)
                For Each dr As DataRow In DetTable.Rows
                    Dim Mac As String = CType(dr("MacNum"), String)
                    Dim ItemMac As String = CType(dr("ItemMac"), String)
                    Dim Chans As Integer = CType(dr("Channels"), Integer)
                    If (ChannelCounts.ContainsKey(ItemMac)) Then
                        ' For example, a common row with 8 channels followed by this device's row
                        ' with 4 yields 4. If the device row with 4 comes first, the later common
                        ' row with 8 is ignored.
                        If ChannelCounts.Item(ItemMac) <> Chans AndAlso (Mac = MacNum) Then
                            ChannelCounts.Item(ItemMac) = Chans
                        End If
                    Else
                        ChannelCounts.Add(ItemMac, Chans)
                    End If
                Next dr
                RetVal = True
            End Using ' DetTable
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function
    ''' <summary>
    ''' Same override rule as BoxList_GetChannelCounts, done differently: a row for this device
    ''' removes any stored name, and then the name is added only if the key is absent.
    ''' </summary>
    Public Function BoxList_GetAllNames(ByVal MacNum As String, _
     ByRef BoxNames As Dictionary(Of String, String)) As Boolean
        Try
            BoxNames = New Dictionary(Of String, String)
            Dim SqlStr As String = "SELECT * FROM BOXLIST " & _
                "WHERE (MacNum='00-00-00-00-00-00') " & _
                "OR (MacNum='" & FixString(MacNum) & "') " & _
                "ORDER BY ItemMac, MacNum DESC"
            Using DetTable As DataTable = FillDataTable("BOXLIST", SqlStr)
                For Each dr As DataRow In DetTable.Rows
                    Dim Mac As String = CType(dr("MacNum"), String)
                    Dim ItemMac As String = CType(dr("ItemMac"), String)
                    Dim BoxName As String = CType(dr("BoxName"), String)
                    If Mac = MacNum Then
                        ' our device uses the name in our device's row (rather than in the parent's row)
                        'so remove the parent's info here
                        BoxNames.Remove(ItemMac)
                    End If
                    ' add the parent's info here (if not already in the collection)
                    If Not BoxNames.ContainsKey(ItemMac) Then
                        BoxNames.Add(ItemMac, BoxName)
                    End If
                Next dr
            End Using ' DetTable
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns one record per ItemMac, choosing this device's row over the one under MacNum
    ''' '00-00-00-00-00-00'. It relies on the ORDER BY placing rows for the same ItemMac next to
    ''' each other, with BoxRec holding the last record added.
    ''' </summary>
    Public Function BoxList_GetRecs(ByVal MacNum As String, _
     ByRef ListRecs As List(Of DataItems.dbBoxList)) As Boolean
        Dim RetVal As Boolean
        Try
            ListRecs = New List(Of DataItems.dbBoxList)
            Dim SqlStr As String = "SELECT * FROM BOXLIST " & _
                "WHERE (MacNum='00-00-00-00-00-00') " & _
                "OR (MacNum='" & FixString(MacNum) & "') " & _
                "ORDER BY ItemMac, MacNum DESC"
            Dim AddIt As Boolean
            Dim BoxRec As DataItems.dbBoxList = Nothing
            Using DetTable As DataTable = FillDataTable("BOXLIST", SqlStr)
                For Each dr As DataRow In DetTable.Rows
                    AddIt = True
                    If Not BoxRec Is Nothing Then
                        ' The comparison is only with the previous record, so a duplicate ItemMac
                        ' is caught only when its rows are adjacent, which the ItemMac sort
                        ' provides.
                        If dr("ItemMac") = BoxRec.ItemMac Then
                            ' Rec XIST but with a different MAC address that is "preloading" another box on the same port
                            ' so we don't need to use it if we already have another rec with a specific Mac
                            AddIt = False
                            ' The record added last is always at the end of ListRecs, so
                            ' RemoveAt(Count - 1) drops exactly the record being replaced by the
                            ' device row.
                            If BoxRec.MacNum <> MacNum AndAlso dr("MacNum") = MacNum Then
                                ' rec we already have is the generic one
                                ' rec we want to use is the specific one
                                ' so remove the generic rec we added, then add the specific one we want 
                                ' (broke into two steps to be more readable)
                                ListRecs.RemoveAt(ListRecs.Count - 1)
                                AddIt = True
                            End If
                        End If
                    End If
                    If AddIt Then
                        BoxRec = New DataItems.dbBoxList
                        BoxRec.MacNum = CType(dr("MacNum"), String)
                        BoxRec.ItemMac = CType(dr("ItemMac"), String)
                        BoxRec.BoxName = CType(dr("BoxName"), String)
                        BoxRec.DevType = CType(dr("DevType"), Integer)
                        BoxRec.Channels = CType(dr("Channels"), Integer)
                        BoxRec.SoftwareMajor = CType(dr("SoftwareMajor"), Integer)
                        BoxRec.SoftwareMinor = CType(dr("SoftwareMinor"), Integer)
                        BoxRec.IPAddr = CType(dr("IPAddr"), String)
                        ListRecs.Add(BoxRec)
                    End If
                Next dr
                RetVal = True
            End Using ' DetTable
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function
    ''' <summary>
    ''' Returns BOXLIST rows whose ItemMac has no BOXES row, or whose BOXES row is in the ignored
    ''' scan state, optionally narrowed to one ItemMac. An item can appear more than once, once per
    ''' MacNum it is stored under, sorted by ItemMac and then MacNum.
    ''' </summary>
    Public Function BoxList_GetMissingRecs(ByVal ItemMac As String, _
     ByRef ListRecs As List(Of DataItems.dbBoxList)) As Boolean
        Dim RetVal As Boolean = False
        Try
            ListRecs = New List(Of DataItems.dbBoxList)
            ' start with all boxlist entries
            Dim fromStr As String = "SELECT A.* FROM BOXLIST AS A " & _
                "LEFT OUTER JOIN BOXES AS B ON A.ItemMac=B.MacNum " & _
                "WHERE ((B.MacNum IS Null) " & _
                "OR (B.ScanState=" & CStr(VoipDeviceInfo.ScanStates.StateIgnored) & ")) "
            ' The ItemMac filter is ANDed after the parenthesised OR, so it narrows both the
            ' missing and the ignored cases; an empty ItemMac returns every such row.
            If Len(ItemMac) > 0 Then
                fromStr = fromStr & "AND (A.ItemMac='" & FixString(ItemMac) & "') "
            End If
            fromStr &= "ORDER BY A.ItemMac, A.MacNum"
            Using DetTable As DataTable = FillDataTable("BOXLIST", fromStr)
                For Each dr As DataRow In DetTable.Rows
                    Dim listRec As New DataItems.dbBoxList
                    listRec.MacNum = CStr(dr("MacNum"))
                    listRec.ItemMac = CStr(dr("ItemMac"))
                    listRec.BoxName = CStr(dr("BoxName"))
                    listRec.DevType = CInt(dr("DevType"))
                    listRec.Channels = CInt(dr("Channels"))
                    listRec.SoftwareMajor = CInt(dr("SoftwareMajor"))
                    listRec.SoftwareMinor = CInt(dr("SoftwareMinor"))
                    listRec.IPAddr = CStr(dr("IPAddr"))
                    ListRecs.Add(listRec)
                Next dr
                RetVal = True
            End Using ' DetTable
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' clear the list if we are failing 
            ' (so we don't have any ghosts left over in missing boxes)
            If Not RetVal Then ListRecs.Clear()
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' Same join and conditions as BoxList_GetMissingRecs but counts distinct ItemMac values, so it
    ''' reports only whether any such item exists and reads no rows.
    ''' </summary>
    Public Function BoxList_MissingRecsExist() As Boolean
        Dim RetVal As Boolean
        Try
            ' if any missing recs exist, the COUNT(*) should be greater than zero
            RetVal = False
            Dim SqlStr As String = "SELECT COUNT(*) FROM (" & _
                "SELECT DISTINCT A.ItemMac FROM BOXLIST AS A " & _
                "LEFT OUTER JOIN BOXES AS B ON A.ItemMac=B.MacNum " & _
                "WHERE (B.MacNum IS Null) " & _
                "OR (B.ScanState=" & CStr(VoipDeviceInfo.ScanStates.StateIgnored) & "))"
            ' ExecuteIntQuery reads the single COUNT value; any positive count gives True.
            If ExecuteIntQuery(SqlStr) > 0 Then RetVal = True
            Return RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try
    End Function
#End Region ' BOXLIST table methods

#End Region ' Public methods placed in alphabetical order by functional group

End Class ' Partial BaseAccess
