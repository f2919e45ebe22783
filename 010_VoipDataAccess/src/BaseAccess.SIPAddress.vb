Imports System.Data.Common
Imports VoipDataAccess.DataSupport.MiscSupport
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.DeviceSupport

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Signs Functions"


    Public Function Signs_Delete(MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim Sql As String

        Try
            RecsChanged = False

            Sql = "DELETE FROM SIGNS WHERE (MacNum='" & FixString(MacNum) & "')"
            ' Returns True even when no row matched. RecsChanged tells the caller whether anything
            ' was removed.
            If PerformCommand(Sql) > 0 Then
                RecsChanged = True
            End If

            Signs_Delete = True

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Signs_Delete = False
        End Try

    End Function


    Public Function Signs_Exists(MacNum As String) As Boolean
        Dim Sql As String
        Dim Recs As Integer
        Dim RetVal As Boolean

        Try
            ' An error also leaves False, so a failure looks the same as a missing record.
            RetVal = False

            Sql = "SELECT COUNT(*) FROM SIGNS WHERE (MacNum='" & FixString(MacNum) & "')"
            Recs = ExecuteIntQuery(Sql)
            If Recs > 0 Then
                RetVal = True
            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function Signs_GetItem(MacNum As String, ByRef Rec As DataItems.dbSign) As Boolean
        Dim Sql As String
        Dim R As DataRow
        Dim RetVal As Boolean

        Try
            RetVal = False

            'Get the record
            Sql = "SELECT * FROM SIGNS WHERE (MacNum='" & FixString(MacNum) & "')"
            Using T As DataTable = FillDataTable("SIGNS", Sql)
                ' Only the first matching row is read.
                If T.Rows.Count > 0 Then
                    'A record exists for this device
                    R = T.Rows(0)

                    'Create the record instance
                    Rec = New DataItems.dbSign

                    'Get the data from the database
                    Rec.MacNum = R("MacNum")
                    Rec.ClockColor = R("ClockColor")
                    Rec.ClockFormat = R("ClockFormat")
                    Rec.MinBrightness = R("MinBrightness")
                    Rec.MaxBrightness = R("MaxBrightness")
                    Rec.LowRaw = R("LowRaw")
                    Rec.HighRaw = R("HighRaw")
                    Rec.IgnoreLight = R("IgnoreLight")
                    Rec.EcoMode = R("EcoMode")
                    Rec.EcoMinutes = R("EcoMinutes")
                    Rec.TextColor = R("TextColor")
                    Rec.TimedBrightness = R("TimedBrightness")
                    Rec.Language = R("Language")

                    RetVal = True
                End If
            End Using

            Return RetVal
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return RetVal
        End Try
    End Function


    Public Function Signs_GetTimedBrightness(MacNum As String) As Boolean
        Dim Sql As String
        Dim RetVal As Boolean

        Try
            RetVal = False

            'Build the sql statement
            Sql = "SELECT TimedBrightness FROM SIGNS WHERE " &
                            "MacNum='" & FixString(MacNum) & "'"

            'Get the data
            RetVal = ExecuteBoolQuery(Sql)

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
        End Try

        Return RetVal
    End Function

#End Region

#Region "SIP Address Checks"
    'this function checks extension and trunk SIP addresses for conflicts for a device on the management form
    'returns an array of SIPAddress items if there are any conflicts
    'returns with no array and True if no conflicts
    'returns False on error
    Public Function SIPAddress_CheckForConflicts(MacNum As String, Channel As Integer, ExtensionNum As Integer,
                                                 BaseAddress As String, ProxyAddress As String,
                                                 ByRef SIPConflicts As List(Of DataItems.dbSIPAddress)) As Boolean

        Dim Sql As String
        Dim R As DataRow
        Dim RetVal As Boolean
        Dim Rec As DataItems.dbSIPAddress

        Try
            RetVal = False

            'create the empty SIPConflicts
            SIPConflicts = New List(Of DataItems.dbSIPAddress)
            SIPConflicts.Clear()

            'reject if no BaseAddress or proxy address was specified
            If Len(BaseAddress) = 0 Or Not IsDefinedAddress(ProxyAddress) Then
                RetVal = True
                Return RetVal
            End If

            'create the sql statement
            Sql = "SELECT * FROM AllSIPAddressQuery WHERE (BaseAddress='" & FixString(BaseAddress) & "') " &
                    "AND (ProxyAddress='" & FixString(ProxyAddress) & "') AND " &
                    "((MacNum <> '" & FixString(MacNum) & "') OR (Channel <> " & Channel & ") OR " &
                    "(ExtensionNum <> " & ExtensionNum & ")) " &
                    "ORDER BY MacNum, Channel, ExtensionNum"

            'fill the data table
            Using T As DataTable = FillDataTable("SIPADDRESS", Sql)

                'build the SIPConflicts array
                For Each R In T.Rows
                    Rec = New DataItems.dbSIPAddress
                    Rec.MacNum = R("MacNum")
                    Rec.Channel = R("Channel")
                    Rec.ExtensionNum = R("ExtensionNum")
                    Rec.BaseAddress = R("BaseAddress")
                    Rec.ProxyAddress = R("ProxyAddress")
                    Rec.Description = R("Description")
                    SIPConflicts.Add(Rec)
                Next

                RetVal = True
            End Using
            Return RetVal

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return RetVal
        End Try
    End Function

    'this function checks the SIP trunk addresses for conflicts
    'returns with an array of SIPAddress items if there are any conflicts
    'returns with No array and a return value of True if no conflicts
    'returns a return value of False on error
    Public Function SIPAddress_CheckForTrunkConflicts(MacNum As String, ProxyAddress As String,
                                                      ByRef SIPConflicts As List(Of DataItems.dbSIPAddress)) As Boolean

        Dim Sql As String
        Dim ItemID As String
        Dim Rows() As DataRow
        Dim R As DataRow
        Dim Rec As DataItems.dbSIPAddress
        Dim RetVal As Boolean
        Dim TT As DataRow

        Try
            RetVal = False

            'create the empty SIPConflicts
            SIPConflicts = New List(Of DataItems.dbSIPAddress)
            SIPConflicts.Clear()

            'reject if no Trunk was specified
            If Len(MacNum) > 0 Then
                'have we got a valid proxy address?
                If Not IsDefinedAddress(ProxyAddress) Then
                    RetVal = True
                    Return RetVal
                End If

                'get all the trunk extensions for this device
                Sql = "SELECT * FROM SIPEXTENSIONS " &
                            "WHERE (MacNum='" & FixString(MacNum) & "') AND " &
                            "(Channel=" & VoipDeviceInfo.DeviceConstants.SIP_TRUNK_CHANNEL & ") ORDER BY ExtensionID"

                'fill the data table
                Using T As DataTable = FillDataTable("SIPEXTENSIONS", Sql, True)
                    'return with no errors if no Trunk numbers
                    If T.Rows.Count = 0 Then
                        RetVal = True
                        Return RetVal
                    End If

                    'get all the SIP addresses using the specified proxy address
                    'exempting the specified Trunk
                    Sql = "SELECT * FROM AllSIPAddressQuery WHERE " &
                            "(ProxyAddress='" & FixString(ProxyAddress) & "') AND " &
                            "(MacNum <> '" & FixString(MacNum) & "') " &
                            "ORDER BY MacNum, Channel, ExtensionNum"

                    'fill the data table
                    Using U As DataTable = FillDataTable("SIPADDRESS", Sql, True)

                        'return with no errors if no base addresses
                        If U.Rows.Count = 0 Then
                            RetVal = True
                            Return RetVal
                        End If

                        'add the conflicting items to the list
                        For Each R In T.Rows
                            'get the extension id
                            ItemID = CStr(R("ExtensionID"))

                            'see if another extension is using this base address
                            If Len(ItemID) > 0 Then
                                Rows = Nothing
                                ' This is a DataTable.Select filter over U, not SQL sent to the
                                ' database.
                                Sql = "BaseAddress='" & FixString(ItemID) & "'"
                                Rows = U.Select(Sql)

                                'add the row to the SIP conflict list if found
                                If Rows.Length > 0 Then
                                    For Each TT In Rows
                                        Rec = New DataItems.dbSIPAddress
                                        Rec.MacNum = TT("MacNum")
                                        Rec.Channel = TT("Channel")
                                        Rec.ExtensionNum = TT("ExtensionNum")
                                        Rec.BaseAddress = TT("BaseAddress")
                                        Rec.ProxyAddress = TT("ProxyAddress")
                                        Rec.Description = TT("Description")
                                        SIPConflicts.Add(Rec)
                                    Next
                                End If
                            End If
                        Next

                        RetVal = True
                    End Using
                End Using
            End If

            Return RetVal
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return RetVal
        End Try
    End Function


    'this function checks the SIP addresses in the SIPADDRESS and SIPEXTENSIONS for conflicts
    'returns True if there are conflicts
    'returns False if no conflicts or an error
    Public Function SIPAddress_ConflictsExist() As Boolean
        Dim Sql As String
        Dim N As Integer
        Dim RetVal As Boolean

        Try
            RetVal = False

            ' This counts duplicated (BaseAddress, ProxyAddress) pairs across all devices. An
            ' error also returns False, so a failure looks like no conflicts.
            Sql = "SELECT COUNT(*) FROM (SELECT BaseAddress, ProxyAddress, COUNT(*) AS NumEntries " &
                  "FROM AllSIPAddressQuery GROUP BY BaseAddress, ProxyAddress " &
                  "HAVING (COUNT(*) > 1))"
            N = ExecuteIntQuery(Sql)
            If N > 0 Then
                RetVal = True
            End If

            Return RetVal
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return RetVal
        End Try
    End Function

    'this function gets a list of all base addresses for a given proxy address
    Public Function SIPAddress_GetAllBaseIDS(ProxyAddress As String, ByRef BaseIDS As HashSet(Of String)) As Boolean
        Dim Sql As String
        Dim R As DataRow
        Dim RetVal As Boolean

        Try
            RetVal = False

            ' The set is created before the proxy check, so an undefined proxy gives True with an
            ' empty set. Repeated base addresses collapse to one entry.
            BaseIDS = New HashSet(Of String)
            If Not IsDefinedAddress(ProxyAddress) Then
                RetVal = True
                Return RetVal
            End If

            'get all the SIP addresses using the specified proxy address
            Sql = "SELECT BaseAddress FROM AllSIPAddressQuery WHERE " &
                    "(ProxyAddress='" & FixString(ProxyAddress) & "')"

            'fill the data table
            Using T As DataTable = FillDataTable("SIPADDRESS", Sql)

                'add the records to the HashSet
                For Each R In T.Rows
                    BaseIDS.Add(R("BaseAddress"))
                Next

                RetVal = True
            End Using

            Return RetVal
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return RetVal
        End Try
    End Function

    'this function gets all the extension and trunk SIP addresses that are in conflict
    'returns with an error condition on error
    Public Function SIPAddress_GetAllConflicts(ByRef SIPConflicts As List(Of DataItems.dbSIPAddress)) As Boolean
        Dim Sql As String
        Dim R As DataRow
        Dim BaseAddress As String
        Dim ProxyAddress As String
        Dim Rec As DataItems.dbSIPAddress
        Dim RetVal As Boolean

        Try
            RetVal = False

            'create the empty SIPConflicts
            SIPConflicts = New List(Of DataItems.dbSIPAddress)
            SIPConflicts.Clear()

            'get the list of sip extensions rooted in conflicting trunk base addresses
            Sql = "SELECT BaseAddress, ProxyAddress, COUNT(*) AS NumEntries " &
                    "FROM AllSIPAddressQuery GROUP BY BaseAddress, ProxyAddress " &
                    "HAVING (COUNT(*) > 1) " &
                    "ORDER BY BaseAddress, ProxyAddress"

            'fill the data table
            Using T As DataTable = FillDataTable("SIPMAIN", Sql)

                ' The list is grouped by pair in BaseAddress, ProxyAddress order, and each group
                ' is sorted by MacNum, Channel, ExtensionNum.
                For Each R In T.Rows
                    'get the base address and proxy address
                    BaseAddress = R("BaseAddress")
                    ProxyAddress = R("ProxyAddress")

                    'get all the items using that base address
                    Sql = "SELECT * FROM AllSIPAddressQuery WHERE " &
                                            "(BaseAddress='" & FixString(BaseAddress) & "') AND " &
                                            "(ProxyAddress='" & FixString(ProxyAddress) & "') " &
                                            "ORDER BY MacNum, Channel, ExtensionNum"

                    'fill the data table
                    Using T2 As DataTable = FillDataTable("SIPSUB", Sql)

                        'build the SIPConflicts array
                        For Each R2 As DataRow In T2.Rows
                            Rec = New DataItems.dbSIPAddress
                            Rec.MacNum = R2("MacNum")
                            Rec.Channel = R2("Channel")
                            Rec.ExtensionNum = R2("ExtensionNum")
                            Rec.BaseAddress = R2("BaseAddress")
                            Rec.ProxyAddress = R2("ProxyAddress")
                            Rec.Description = R2("Description")
                            SIPConflicts.Add(Rec)
                        Next
                    End Using
                Next

                RetVal = True
            End Using

            Return RetVal
        Catch ex As Exception
            ' When an error occurs partway through, SIPConflicts keeps the entries already added,
            ' and the function returns False.
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return RetVal
        End Try
    End Function

#End Region

#Region "SIPADDRESSLIST Table"

    Private Function SIPAddressList_BuildKey(ItemMac As String, ItemType As Integer, Channel As Integer, BaseAddress As String) As String
        Dim Key As String = ""

        Try
            'get the key
            Key = ItemMac & ";" & ItemType & ";" & Channel & ";" & BaseAddress
            ' Upper-casing makes keys that differ only in letter case equal. For example, "aa-bb",
            ' 1, 2, "x100" gives "AA-BB;1;2;X100".
            Key = UCase(Key)

            Return Key
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return Key
        End Try
    End Function

    ''' <summary>
    ''' Reloads one device's contribution to the shared list. Items already stored under MacNum
    ''' '00-00-00-00-00-00' are reused. Unknown items are added under that MacNum, and items whose
    ''' addresses or description differ are added under this device's MacNum. NeedsUpdate is set
    ''' when the stored data and this list disagree in a way this call does not resolve.
    ''' </summary>
    Public Function SIPAddressList_AddOnLoad(MacNum As String, ListRecs As List(Of DataItems.dbSIPAddressList), ByRef NeedsUpdate As Boolean) As Boolean
        Dim Sql As String
        Dim ItemMac As String
        Dim ItemType As String
        Dim Channel As Integer
        Dim BaseAddress As String
        Dim ProxyAddress As String
        Dim Description As String
        Dim Index As Integer
        Dim NewDBCount As Integer
        Dim NewFileCount As Integer
        Dim DBCount As Integer
        Dim RetVal As Boolean

        Try
            RetVal = False

            NeedsUpdate = False
            NewDBCount = 0
            NewFileCount = 0

            'delete all records for this device from the database
            Sql = "DELETE FROM SIPADDRESSLIST WHERE MacNum='" & FixString(MacNum) & "'"
            ' The device's own rows go first, so NewTable below holds only the shared rows plus
            ' rows added during this call. The MacNum check further down therefore only finds rows
            ' added by an earlier item in this same list.
            PerformCommand(Sql)

            'get the DB records with the empty MacNum
            Sql = "SELECT * FROM SIPADDRESSLIST WHERE MacNum='00-00-00-00-00-00'"

            'fill the data table
            Using NewTable As New DataTable("SIPADDRESSLIST"), DA As DbDataAdapter = GetDbDataAdapter(Sql)
                Dim R As DataRow
                Dim T() As DataRow

                ' FillSchema supplies column types and key information that NewRow and the command
                ' builder rely on.
                DA.FillSchema(NewTable, SchemaType.Source)
                DA.Fill(NewTable)
                DBCount = NewTable.Rows.Count

                If ListRecs Is Nothing Then
                    RetVal = True
                ElseIf ListRecs.Count = 0 Then
                    RetVal = True
                End If

                ' A Nothing or empty list still returns True after the device's rows are deleted.
                ' NeedsUpdate is raised only when shared rows exist.
                If RetVal Then
                    'special condition if no records in the file or DB read failure
                    'if there are database records then remove them
                    If DBCount > 0 Then NeedsUpdate = True
                    Return RetVal
                End If

                'loop for all records in the ListRecs
                For Index = 0 To ListRecs.Count - 1
                    'get the channel info
                    ItemMac = ListRecs(Index).ItemMac
                    ItemType = ListRecs(Index).ItemType
                    Channel = ListRecs(Index).Channel
                    BaseAddress = ListRecs(Index).BaseAddress
                    ProxyAddress = ListRecs(Index).ProxyAddress
                    Description = ListRecs(Index).Description

                    'see if a record exists in the DB for this item
                    T = Nothing
                    Sql = "(ItemMac='" & FixString(ItemMac) & "') AND " &
                                    "(ItemType=" & ItemType & ") AND " &
                                    "(Channel=" & Channel & ")"
                    ' Extensions are also matched on BaseAddress, so one channel may hold several
                    ' extension rows. Other item types match one row per ItemMac, ItemType and
                    ' Channel.
                    If ItemType = SIPAddressType.TrunkExt Then
                        'see if a record exists in the DB for this extension
                        Sql = Sql & " AND (BaseAddress='" & FixString(BaseAddress) & "')"
                    End If
                    T = NewTable.Select(Sql)

                    'create a new record if not found
                    If T.Length = 0 Then
                        R = NewTable.NewRow

                        R("MacNum") = "00-00-00-00-00-00"
                        R("ItemMac") = ItemMac
                        R("ItemType") = ItemType
                        R("Channel") = Channel
                        R("BaseAddress") = BaseAddress
                        R("ProxyAddress") = ProxyAddress
                        R("Description") = Description

                        NewTable.Rows.Add(R)

                        'update the record count
                        NewDBCount += 1
                    Else
                        'see if the DB item needs updating
                        R = T(0)
                        ' A row added by an earlier item in this loop is also found by Select, so
                        ' a repeated item in ListRecs is compared against that row, not only
                        ' against stored rows.
                        If (StrComp(R("BaseAddress"), BaseAddress) <> 0) Or
                            (StrComp(R("ProxyAddress"), ProxyAddress) <> 0) Or
                            (StrComp(R("Description"), Description) <> 0) Then
                            'see if the specified MacNum is already using this item
                            T = Nothing
                            ' This appends to the same filter, so for extensions the BaseAddress
                            ' condition still applies.
                            Sql = Sql & " AND (MacNum='" & FixString(MacNum) & "')"
                            T = NewTable.Select(Sql)
                            ' A second differing entry for the same key is not added again. It
                            ' only raises NeedsUpdate.
                            If T.Length > 0 Then
                                'update is required if an entry exists with the specified MacNum
                                NeedsUpdate = True
                            Else
                                'create a new row
                                R = NewTable.NewRow

                                R("MacNum") = MacNum
                                R("ItemMac") = ItemMac
                                R("ItemType") = ItemType
                                R("Channel") = Channel
                                R("BaseAddress") = BaseAddress
                                R("ProxyAddress") = ProxyAddress
                                R("Description") = Description

                                NewTable.Rows.Add(R)

                                'update the record count
                                NewFileCount += 1
                            End If
                        End If
                    End If
                Next

                If (NewDBCount > 0) Or (NewFileCount > 0) Then
                    'update the database with the new values
                    Using Cb As DbCommandBuilder = GetDbCommandBuilder(DA)
                        ' Only the insert command is built; the rows in NewTable are either
                        ' unchanged or newly added.
                        DA.InsertCommand = Cb.GetInsertCommand
                        PerformUpdate(DA, NewTable)
                    End Using
                End If

                'see if more records were found than were added
                If (DBCount > 0) AndAlso (DBCount + NewDBCount <> ListRecs.Count) Then
                    NeedsUpdate = True
                End If

                RetVal = True

                'set the update required flag
                If NewDBCount > 0 Then
                    Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.SIPAddressList)
                End If
            End Using

            Return RetVal
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return RetVal
        End Try
    End Function

    'this function deletes the specified record from the table
    Public Function SIPAddressList_Delete(ItemMac As String, ItemType As SIPAddressType, Channel As Integer, ByRef RecsChanged As Boolean) As Boolean
        Dim Sql As String
        Dim Recs As Integer

        Try
            RecsChanged = False

            ' No MacNum filter is applied, so shared and device-specific rows for the item are
            ' both removed, across every BaseAddress.
            Sql = "DELETE FROM SIPADDRESSLIST " &
                    "WHERE (ItemMac='" & FixString(ItemMac) & "') AND " &
                    "(ItemType=" & ItemType & ") AND " &
                    "(Channel=" & Channel & ")"
            Recs = PerformCommand(Sql)

            If Recs > 0 Then
                RecsChanged = True
            End If

            Return True
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    'this function deletes the specified SIP extension from the table
    Public Function SIPAddressList_Delete(ItemMac As String, ItemType As SIPAddressType, Channel As Integer, BaseAddress As String, ByRef RecsChanged As Boolean) As Boolean
        Dim Sql As String
        Dim Recs As Integer

        Try
            RecsChanged = False

            ' This overload narrows the delete to one base address, which matters for extensions
            ' that share a channel.
            Sql = "DELETE FROM SIPADDRESSLIST " &
                    "WHERE (ItemMac='" & FixString(ItemMac) & "') AND " &
                    "(ItemType=" & ItemType & ") AND " &
                    "(Channel=" & Channel & ") AND " &
                    "(BaseAddress='" & FixString(BaseAddress) & "')"
            Recs = PerformCommand(Sql)

            If Recs > 0 Then
                RecsChanged = True
            End If

            Return True
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    'this function deletes all the records in the sip list that reference the specified item mac
    Public Function SIPAddressList_DeleteItems(ItemMac As String, ByRef ChangedMacs As HashSet(Of String)) As Boolean
        Dim RetVal As Boolean

        Try
            ' ChannelOnly False makes the 0 channel irrelevant; every channel of ItemMac is
            ' removed.
            RetVal = SIPAddressList_DeleteItems(ItemMac, False, 0, ChangedMacs)
            Return RetVal
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return RetVal
        End Try
    End Function

    ''' <summary>
    ''' ChangedMacs collects each distinct MacNum whose rows were removed, which can include the
    ''' shared '00-00-00-00-00-00' value.
    ''' </summary>
    Public Function SIPAddressList_DeleteItems(ItemMac As String, ChannelOnly As Boolean, Channel As Integer, ByRef ChangedMacs As HashSet(Of String)) As Boolean
        Dim Sql As String
        Dim RetVal As Boolean
        Dim MacNum As String

        Try
            RetVal = False

            ChangedMacs = New HashSet(Of String)

            Sql = "SELECT * FROM SIPADDRESSLIST WHERE (ItemMac='" & FixString(ItemMac) & "') "
            ' When ChannelOnly is False, Channel is ignored and every row for ItemMac is removed.
            If ChannelOnly Then
                Sql = Sql & "AND (Channel=" & Channel & ") "
            End If
            Sql = Sql & "ORDER BY MacNum"

            'fill the data table
            Using T As New DataTable("SIPADDRESSLIST"), DA As DbDataAdapter = GetDbDataAdapter(Sql)
                ' The delete command builder needs the table's key information, which FillSchema
                ' loads.
                DA.FillSchema(T, SchemaType.Source)
                DA.Fill(T)

                'return with no errors if zero records were found
                If T.Rows.Count = 0 Then
                    RetVal = True
                    Return RetVal
                End If

                'add to the changed macs and delete the records
                For Each R As DataRow In T.Rows
                    MacNum = R("MacNum")
                    If Not ChangedMacs.Contains(MacNum) Then
                        ChangedMacs.Add(MacNum)
                    End If
                    R.Delete()
                Next

                'update the file
                Using Cb As DbCommandBuilder = GetDbCommandBuilder(DA)
                    DA.DeleteCommand = Cb.GetDeleteCommand
                    PerformUpdate(DA, T)
                    RetVal = True
                End Using
            End Using

            Return RetVal
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return RetVal
        Finally
            ' This also runs after the Return inside Try, so callers get a non-empty ChangedMacs
            ' only on success.
            If Not RetVal Then ChangedMacs.Clear()
        End Try
    End Function

    Public Function SIPAddressList_DeleteRecsFromDevice(MacNum As String, ByRef RecsChanged As Boolean) As Boolean
        Dim Sql As String
        Dim Recs As Integer

        Try
            RecsChanged = False

            ' Only rows owned by this device are removed. The shared rows under
            ' '00-00-00-00-00-00' stay.
            Sql = "DELETE FROM SIPADDRESSLIST WHERE (MacNum='" & FixString(MacNum) & "')"
            Recs = PerformCommand(Sql)

            If Recs > 0 Then
                RecsChanged = True
            End If

            Return True
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

#End Region

End Class
