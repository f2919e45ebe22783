Option Strict On
Option Explicit On

Imports System.Data.Common
Imports System.Data.SQLite

Imports VoipDataAccess.DataSupport.MiscSupport
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Imports Nortavio.Common.IPSupport

Partial Public Class BaseAccess : Inherits AccessHost

#Region "UA848 Inputs Table"

#Region "Load Methods"

    Public Function Inputs848_GetItem(ByRef InputRec As dbInput848, ByVal MacNum As String, ByVal InputNum As Integer) As Boolean

        Dim RetVal As Boolean = False
        Dim CmdStr As String
        Dim dbRow As DataRow

        Try

            CmdStr = "SELECT * FROM INPUTS848 WHERE " & _
                "(MacNum='" & FixString(MacNum) & "')" & _
                " AND (InputNum=" & InputNum & ")"

            Using Tbl As DataTable = FillDataTable("INPUTS848", CmdStr)

                If Tbl.Rows.Count > 0 Then

                    dbRow = Tbl.Rows(0)
                    ' InputRec is replaced only when a row exists; otherwise the caller's value is
                    ' untouched. A NULL column makes a conversion below throw, and the method then
                    ' returns False with InputRec only partly filled.
                    InputRec = New dbInput848()

                    InputRec.MacNum = CStr(dbRow("MacNum"))
                    InputRec.InputNum = CInt(dbRow("InputNum"))
                    InputRec.Description = CStr(dbRow("Description"))
                    InputRec.Priority = CStr(dbRow("Priority"))
                    InputRec.SendState = CStr(dbRow("SendState"))
                    InputRec.GroupHandshake = CBool(dbRow("GroupHandshake"))
                    InputRec.DestCode = CStr(dbRow("DestCode"))
                    InputRec.DestRelay = CInt(dbRow("DestRelay"))
                    InputRec.DestGroup = CBool(dbRow("DestGroup"))
                    InputRec.DestFormat = CType(dbRow("DestFormat"), CodeMapFormats)
                    InputRec.ResendInterval = CInt(dbRow("ResendInterval"))
                    InputRec.ResendCheck = CInt(dbRow("ResendCheck"))
                    InputRec.BootDelay = CInt(dbRow("BootDelay"))
                    InputRec.ValidityDelay = CInt(dbRow("ValidityDelay"))
                    InputRec.SIPActiveTime = CInt(dbRow("SIPActiveTime"))
                    InputRec.VPHActiveTime = CInt(dbRow("VPHActiveTime"))
                    InputRec.BaseActiveTime = CInt(dbRow("BaseActiveTime"))
                    InputRec.CtlMode = CInt(dbRow("CtlMode"))
                    InputRec.DeactivateMode = CInt(dbRow("DeactivateMode"))
                    RetVal = True

                End If

            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return RetVal
        End Try

    End Function

    Public Function Inputs848_GetLoadedNums(ByVal MacNum As String, _
            ByRef InputNums As HashSet(Of Integer)) As Boolean

        Dim CmdStr As String
        Dim InpNum As Integer

        Try

            ' The set is always replaced, so a device with no rows gives an empty set and True. A
            ' HashSet does not keep the ORDER BY order.
            InputNums = New HashSet(Of Integer)

            CmdStr = "SELECT InputNum FROM INPUTS848" & _
                     " WHERE (MacNum='" & FixString(MacNum) & "')" & _
                     " ORDER BY InputNum"

            Using Tbl As DataTable = FillDataTable("INPUTS848", CmdStr)

                If Tbl.Rows.Count > 0 Then

                    For Each dbRow As DataRow In Tbl.Rows
                        InpNum = CInt(dbRow("InputNum"))
                        InputNums.Add(InpNum)
                    Next

                End If

            End Using

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

#End Region

#Region "Update Methods"

    Public Function Inputs848_ResetDestByFormat(ByVal MacNum As String, _
            ByVal ResetFormats As List(Of Integer), ByRef RecsChanged As Boolean) As Boolean

        Dim CmdStr, WhereStr As String

        Try

            '-assume failure
            RecsChanged = False

            ' An empty list returns True with RecsChanged False and no database access. A Nothing
            ' list throws, which returns False.
            If ResetFormats.Count > 0 Then

                '-build WHERE condition to match any of the passed DestFormat values
                WhereStr = Build_FieldMatchCond("DestFormat", ResetFormats)

                '-build command to reset matching DestCode/DestRelay/DestGroup/DestFormat fields
                CmdStr = "UPDATE INPUTS848" & _
                        " SET DestCode='', DestRelay=0" & _
                            ", DestGroup=" & FixBool(False) & _
                            ", DestFormat=0" & _
                        " WHERE (MacNum='" & FixString(MacNum) & "')" & _
                        " AND " & WhereStr

                '-execute command
                If PerformCommand(CmdStr) > 0 Then RecsChanged = True

            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    Public Function Inputs848_ResetVPHSettings(ByVal MacNum As String, _
                                         ByRef RecsChanged As Boolean) As Boolean

        Dim CmdStr As String

        Try

            '-assume failure
            RecsChanged = False

            ' The WHERE skips rows that already hold these values. Only rows that actually differ
            ' count toward RecsChanged.
            CmdStr = "UPDATE INPUTS848" & _
                    " SET VPHActiveTime=5" & _
                        ", BaseActiveTime=0" & _
                        ", CtlMode=0" & _
                        ", DeactivateMode=0" & _
                    " WHERE (MacNum='" & FixString(MacNum) & "')" & _
                    " AND ((VPHActiveTime <> 5)" & _
                        " OR (BaseActiveTime <> 0)" & _
                        " OR (CtlMode <> 0)" & _
                        " OR (DeactivateMode <> 0))"

            '-execute command
            If PerformCommand(CmdStr) > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function


    Public Function Inputs848_SetBootDelay(ByVal MacNum As String, _
                                         ByVal BootDelay As Integer, _
                                         ByRef RecsChanged As Boolean) As Boolean

        Dim CmdStr As String

        Try

            '-assume failure
            RecsChanged = False

            ' Rows already at BootDelay are excluded, so RecsChanged reflects real changes only.
            CmdStr = "UPDATE INPUTS848" & _
                    " SET BootDelay=" & BootDelay & _
                    " WHERE (MacNum='" & FixString(MacNum) & "')" & _
                    " AND (BootDelay <> " & BootDelay & ")"

            '-execute command
            If PerformCommand(CmdStr) > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    Public Function Inputs848_SetSendState(ByVal MacNum As String, _
                                           ByVal OldState As String, _
                                           ByVal NewState As String, _
                                           ByRef RecsChanged As Boolean) As Boolean

        Dim CmdStr As String

        Try

            '-assume failure
            RecsChanged = False

            ' Only inputs currently in OldState move to NewState; inputs in any other state are
            ' left alone. If OldState equals NewState, the rows still match and RecsChanged can be
            ' True with nothing changed.
            CmdStr = "UPDATE INPUTS848" & _
                    " SET SendState='" & FixString(NewState) & "'" & _
                    " WHERE (MacNum='" & FixString(MacNum) & "')" & _
                    " AND (SendState='" & FixString(OldState) & "')"

            '-execute command
            If PerformCommand(CmdStr) > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    Public Function Inputs848_SetSIPActiveTime(ByVal MacNum As String, _
                                         ByVal SIPActiveTime As Integer, _
                                         ByRef RecsChanged As Boolean) As Boolean

        Dim CmdStr As String

        Try

            '-assume failure
            RecsChanged = False

            ' Rows already at SIPActiveTime are excluded, so RecsChanged reflects real changes
            ' only.
            CmdStr = "UPDATE INPUTS848" & _
                    " SET SIPActiveTime=" & SIPActiveTime & _
                    " WHERE (MacNum='" & FixString(MacNum) & "')" & _
                    " AND (SIPActiveTime <> " & SIPActiveTime & ")"

            '-execute command
            If PerformCommand(CmdStr) > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    Public Function Inputs848_SetValidityDelay(ByVal MacNum As String, _
                                     ByVal ValidityDelay As Integer, _
                                     ByRef RecsChanged As Boolean) As Boolean

        Dim CmdStr As String

        Try

            '-assume failure
            RecsChanged = False

            ' Rows already at ValidityDelay are excluded, so RecsChanged reflects real changes
            ' only.
            CmdStr = "UPDATE INPUTS848" & _
                    " SET ValidityDelay=" & ValidityDelay & _
                    " WHERE (MacNum='" & FixString(MacNum) & "')" & _
                    " AND (ValidityDelay <> " & ValidityDelay & ")"

            '-execute command
            If PerformCommand(CmdStr) > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

#End Region

#Region "Support Methods"

    Public Function Inputs848_UsesRelay(ByVal DialCode As String, _
                                 ByVal RelayNum As Integer) As Boolean

        Dim CmdStr As String
        Dim Res As Boolean = False

        Try

            ' Checks every device, since there is no MacNum filter, and only non-group
            ' destinations. An error also returns False, the same as "relay not used".
            CmdStr = "SELECT COUNT(*) FROM INPUTS848" &
                         " WHERE (DestCode='" & FixString(DialCode) & "')" &
                         " AND (DestRelay=" & RelayNum & ")" &
                         " AND " & BoolCond("DestGroup", False)

            If ExecuteIntQuery(CmdStr) > 0 Then Res = True

            Return Res

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return Res
        End Try

    End Function

#End Region

#End Region

#Region "IP Pool Table"

    Public Function IPPool_ConvertToRanges() As Boolean

        Dim CmdStr As String = Nothing
        Dim dbSub As dbSubnet

        Dim IPAddrStr As String
        Dim IPAddress As UInt32
        Dim SubnetID As Integer

        Dim ExpNextAddr As UInt32
        Dim RangeID As Integer
        Dim RangeRecs As List(Of dbIPRange)

        Dim RetVal As Boolean
        Dim Subnets As List(Of dbSubnet) = Nothing
        Dim RangeHash As Dictionary(Of Integer, Integer)

        Dim i As Integer
        Dim MaxPoolRec As Integer

        Dim AddNewRange, ChkAgain As Boolean
        Dim CurRangeRec, LastRangeRec As dbIPRange

        Try

            '-assume success
            RetVal = True

            '-fill in defaults
            LastRangeRec = Nothing
            RangeRecs = New List(Of dbIPRange)

            '-set up Hash to track RangeID for each subnet that gets a new range added
            RangeHash = New Dictionary(Of Integer, Integer)

            '-read IPPOOL table in SeqNum sequence
            CmdStr = "SELECT * FROM IPPOOL" & _
                     " ORDER BY SeqNum"
            ' Contiguity is only checked against the row just before, in SeqNum order. Addresses
            ' that are adjacent but stored out of order (.6 then .5) become separate ranges.
            Using PoolTbl As DataTable = FillDataTable("IPPOOL", CmdStr)

                '-get the number of IPPool recs
                If PoolTbl.Rows.Count > 0 Then
                    MaxPoolRec = PoolTbl.Rows.Count - 1

                    '-loop through recs and collect them into address ranges
                    For i = 0 To MaxPoolRec

                        '-assume this rec does not require new range
                        AddNewRange = False

                        '-assume this record is not discarded
                        ChkAgain = False

                        '-fill in defaults
                        CurRangeRec = Nothing

                        '-get the IP Address and convert it to numeric
                        IPAddrStr = CStr(PoolTbl.Rows(i)("IPAddress"))
                        IPAddress = IPStringToUInt32(IPAddrStr)

                        '-if IP is 0.0.0.0, then the address is discarded
                        If IPAddress = 0 Then
                            AddNewRange = True
                            ChkAgain = True
                        Else

                            '-find the subnet record this address belongs with
                            dbSub = Subnets_FindForAddress(IPAddrStr, False, Subnets)

                            '-if no subnet exists for this address then this
                            '   address cant be converted - so we skip adding it
                            '   (and add a warning log message)
                            If dbSub Is Nothing Then
                                ' Same as a zero address: the row is logged and dropped, and any
                                ' open range is closed.
                                AddNewRange = True
                                ChkAgain = True
                            Else

                                '-set the subnet id of this address
                                SubnetID = dbSub.SubnetID

                                '-if this is the first IP in recordset then
                                '  just set it as the minimum address of a
                                '  new IPRANGES rec
                                If LastRangeRec Is Nothing Then
                                    AddNewRange = True

                                    '-if this subnet doesn't match the expected subnet
                                    '   then we need a new block
                                ElseIf SubnetID <> LastRangeRec.SubnetID Then
                                    AddNewRange = True

                                    '   if the range already ends at the highest
                                    '   address, then we need a new block
                                ElseIf LastRangeRec.MaxAddress = UInt32.MaxValue Then
                                    ' Without this check, MaxAddress + 1 would fall outside UInt32
                                    ' and the conversion on the next branch would fail.
                                    AddNewRange = True

                                    '-calculate what we expect address of next entry
                                    '   in this subnet to be if in same block
                                Else
                                    ExpNextAddr = CUInt(LastRangeRec.MaxAddress + 1)

                                    '   if address doesn't match expected value then
                                    '   we need a new block
                                    If IPAddress <> ExpNextAddr Then
                                        ' A gap or a lower address starts a new range. Ranges are
                                        ' never extended downward or merged later.
                                        AddNewRange = True
                                    Else
                                        '-address is contiguous with last one,
                                        '  so just update max address of range
                                        LastRangeRec.MaxAddress = IPAddress
                                    End If

                                End If

                                '-if we must add a new block then create a new rec
                                '  and add it, and continue adding addresses to it
                                '   until we have a non-matching address
                                If AddNewRange Then

                                    '-create a new block
                                    CurRangeRec = New dbIPRange

                                    '-set block subnet ID
                                    CurRangeRec.SubnetID = SubnetID

                                    '-set min = max = address for new block
                                    CurRangeRec.MinAddress = IPAddress
                                    CurRangeRec.MaxAddress = IPAddress

                                    '-increment the Range ID for a new range in this subnet
                                    If RangeHash.TryGetValue(SubnetID, RangeID) Then

                                        '-increment the block ID
                                        RangeID += 1

                                        '-update the hash with the new block ID
                                        RangeHash(SubnetID) = RangeID
                                    Else

                                        '-doesn't exist: add the rec
                                        RangeID = 1
                                        ' RangeIDs are numbered per subnet, starting at 1 and
                                        ' rising by one for each new range in that subnet. Rows
                                        ' ordered A, B, A give subnet A ranges 1 and 2 and subnet
                                        ' B range 1.
                                        RangeHash.Add(SubnetID, RangeID)
                                    End If

                                    '-set the range id of the new range block
                                    CurRangeRec.RangeID = RangeID

                                End If

                            End If

                        End If

                        '-if we should add a new block (or we are on last IPPool rec)
                        '  then see if anything needs to be added for previous record
                        If AddNewRange Or i = MaxPoolRec Then

                            '-if we are converting an address range, then add
                            '  the previous one to our list
                            If LastRangeRec IsNot Nothing Then

                                ' The open range is only added here, when it is closed or on the
                                ' last row. If the last row extended it, it already holds its
                                ' final MaxAddress.
                                RangeRecs.Add(LastRangeRec)
                                LastRangeRec = Nothing

                            End If

                            '-if we are starting a new address range then save this
                            '   one in case the next address continues it
                            If AddNewRange And CurRangeRec IsNot Nothing Then
                                ' On the last row there is no next row to close a new range, so it
                                ' is added at once rather than kept open.
                                If i = MaxPoolRec Then
                                    RangeRecs.Add(CurRangeRec)
                                Else
                                    LastRangeRec = CurRangeRec
                                End If

                            End If

                        End If

                        '-if we discarded this record because of bad address, then create
                        '   a warning message log entry
                        If ChkAgain Then
                            ' CmdStr is reused here only as the log text; the query has already
                            ' run.
                            CmdStr = String.Format("Incompatible address discarded during IP Pool conversion - {0}", IPAddrStr)
                            DBLog_Add(DataCommon.LogMsgTypes.Warn, CmdStr)
                        End If

                    Next

                End If

            End Using

            '-add the collected ranges
            If RangeRecs.Count > 0 Then

                ' The ranges are written before IPPOOL is cleared, so a failure while building
                ' them leaves the pool rows in place.
                If Not IPRanges_Add(RangeRecs) Then Return False
            End If

            '-delete all the old database recs
            If Not IPPool_DeleteAll() Then RetVal = False

            '-done
            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

#End Region

#Region "IP Ranges Table"

#Region "Add/Delete Methods"

    Public Function IPPool_DeleteAll() As Boolean

        Dim CmdStr As String

        Try

            ' Returns True whether or not any rows existed.
            CmdStr = "DELETE FROM IPPOOL"
            PerformCommand(CmdStr)
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    Public Function IPRanges_Add(ByVal Recs As List(Of dbIPRange)) As Boolean

        Dim CmdStr As String
        Dim Res As Boolean
        Dim NewRow As DataRow

        Try

            '-assume success
            Res = True

            '-if we have something to do then...
            If Recs Is Nothing OrElse Recs.Count = 0 Then

                '-no action required - we are done
            Else

                '-create the command strings needed
                CmdStr = "SELECT * FROM IPRANGES" & _
                         " WHERE 1=2"

                'retrieve schema and update existing table based on command string
                Using Tbl As New DataTable("IPRANGES")

                    ' WHERE 1=2 matches no rows. FillSchema and Fill therefore give an empty table
                    ' with the IPRANGES columns, and the update can only insert the rows added
                    ' below.
                    Using Da As DbDataAdapter = GetDbDataAdapter(CmdStr)

                        '-fill in the table schema
                        Da.FillSchema(Tbl, SchemaType.Source)
                        Da.Fill(Tbl)

                        '-create row for each passed record and add it to the table
                        For Each dbItem As dbIPRange In Recs

                            '-create a new data row and fill it in
                            NewRow = Tbl.NewRow()
                            NewRow("SubnetID") = dbItem.SubnetID
                            NewRow("RangeID") = dbItem.RangeID
                            NewRow("MinAddress") = dbItem.MinAddress
                            NewRow("MaxAddress") = dbItem.MaxAddress
                            NewRow("ScanPrimary") = dbItem.ScanPrimary
                            NewRow("ScanSecondary") = dbItem.ScanSecondary
                            NewRow("ScanRouter") = dbItem.ScanRouter

                            '-add it to the table
                            Tbl.Rows.Add(NewRow)

                        Next

                        '-insert the new rows into the database
                        Using Cb As DbCommandBuilder = GetDbCommandBuilder(Da)
                            ' The command builder creates the INSERT from the SELECT * columns.
                            ' Every column the table needs must be set on NewRow above.
                            Da.InsertCommand = Cb.GetInsertCommand()
                            PerformUpdate(Da, Tbl)
                        End Using

                    End Using

                End Using

            End If

            Return Res

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    Public Function IPRanges_ClearScanFlags(ByVal SubnetID As Integer) As Boolean

        Dim CmdStr As String

        Try

            CmdStr = "UPDATE IPRANGES" & _
                     " SET ScanPrimary=" & FixBool(False) & _
                        ", ScanSecondary=" & FixBool(False) & _
                        ", ScanRouter=" & FixBool(False) & _
                     " WHERE SubnetID=" & SubnetID

            PerformCommand(CmdStr)
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    Public Function IPRanges_DeleteAll() As Boolean

        Dim CmdStr As String

        Try

            CmdStr = "DELETE FROM IPRANGES"
            PerformCommand(CmdStr)
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    Public Function IPRanges_DeleteAllForSubnet(ByVal SubnetID As Integer) As Boolean

        Dim CmdStr As String

        Try

            ' Returns True even when no rows matched.
            CmdStr = "DELETE FROM IPRANGES" & _
                     " WHERE SubnetID=" & SubnetID
            PerformCommand(CmdStr)
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

#End Region

#Region "Load Methods"

    Public Function IPRanges_GetAll(ByVal SubnetID As Integer, _
                                      ByRef Recs As List(Of dbIPRange)) As Boolean

        Dim RetVal As Boolean
        Dim CmdStr As String
        Dim dbRow As DataRow
        Dim dbItem As dbIPRange

        Try

            '-assume success
            RetVal = True

            '-clear the records collection
            Recs = New List(Of dbIPRange)

            '-define the SQL command
            CmdStr = "SELECT * FROM IPRANGES" & _
                     " WHERE SubnetID=" & SubnetID & _
                     " ORDER BY MinAddress, MaxAddress"

            '-read all selected recs
            Using Tbl As DataTable = FillDataTable("IPRANGES", CmdStr)

                '-return the selected records
                For Each dbRow In Tbl.Rows

                    dbItem = New dbIPRange
                    dbItem.SubnetID = CInt(dbRow("SubnetID"))
                    dbItem.RangeID = CInt(dbRow("RangeID"))
                    ' The value is read through Decimal before UInt32. A stored value outside 0 to
                    ' UInt32.MaxValue throws; the method then returns False with Recs holding only
                    ' the rows read so far.
                    dbItem.MinAddress = CUInt(CDec(dbRow("MinAddress")))
                    dbItem.MaxAddress = CUInt(CDec(dbRow("MaxAddress")))
                    dbItem.ScanPrimary = CBool(dbRow("ScanPrimary"))
                    dbItem.ScanSecondary = CBool(dbRow("ScanSecondary"))
                    dbItem.ScanRouter = CBool(dbRow("ScanRouter"))
                    Recs.Add(dbItem)

                Next

            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    Public Function IPRanges_GetAllForOverride(ByRef Recs As Dictionary(Of Integer, List(Of dbIPRange))) As Boolean

        Dim RetVal As Boolean
        Dim CmdStr As String
        Dim dbRow As DataRow
        Dim dbItem As dbIPRange
        Dim SubnetID As Integer

        Try

            '-assume success
            RetVal = True

            '-clear the records collection
            Recs = New Dictionary(Of Integer, List(Of dbIPRange))

            '-define the SQL command
            CmdStr = "SELECT A.* FROM IPRANGES AS A" & _
                     " WHERE (EXISTS (SELECT B.SubnetID FROM SUBNETS AS B" & _
                                    " WHERE (B.SubnetID=A.SubnetID)" & _
                                    " AND " & BoolCond("B.UseRangePorts", True) & "))" & _
                     " ORDER BY A.SubnetID, A.MinAddress, A.MaxAddress"

            '-read all selected recs
            Using Tbl As DataTable = FillDataTable("IPRANGES", CmdStr)

                '-add all subnets with at least one range
                '  to the return value
                For Each dbRow In Tbl.Rows

                    SubnetID = CInt(dbRow("SubnetID"))

                    '-create the range record
                    dbItem = New dbIPRange()
                    dbItem.SubnetID = SubnetID
                    dbItem.RangeID = CInt(dbRow("RangeID"))
                    dbItem.MinAddress = CUInt(CDec(dbRow("MinAddress")))
                    dbItem.MaxAddress = CUInt(CDec(dbRow("MaxAddress")))
                    dbItem.ScanPrimary = CBool(dbRow("ScanPrimary"))
                    dbItem.ScanSecondary = CBool(dbRow("ScanSecondary"))
                    dbItem.ScanRouter = CBool(dbRow("ScanRouter"))
                    ' Only subnets that have UseRangePorts set and at least one range get a key.
                    ' Each list keeps the query order: MinAddress, then MaxAddress.
                    If Not Recs.ContainsKey(SubnetID) Then
                        Recs.Add(SubnetID, New List(Of dbIPRange))
                    End If
                    Recs(SubnetID).Add(dbItem)

                Next

            End Using

            '-done
            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    Public Function IPRanges_GetNumRanges() As Integer

        Dim RetVal As Integer
        Dim CmdStr As String

        Try

            '-assume failure
            RetVal = 0

            CmdStr = "SELECT COUNT(*) FROM IPRANGES"
            ' Returns 0 on error as well as for an empty table.
            RetVal = ExecuteIntQuery(CmdStr)
            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return RetVal
        End Try

    End Function

#End Region

#End Region

    '------------------- Support Routines ------------------------------------

#Region "JOBCONTACTS Table Support Methods"

    Private Function JobContacts_GetRowValues(ByRef dbRow As DataRow, _
                        ByRef ContactRec As dbContactJob) As Boolean

        Dim RetVal As Boolean = False

        Try

            ' The caller must supply ContactRec; it is filled in place, not replaced. A NULL
            ' column throws partway through, leaving the record partly overwritten and returning
            ' False.
            If dbRow IsNot Nothing And ContactRec IsNot Nothing Then

                ContactRec.JobNum = CInt(dbRow("JobNum"))
                ContactRec.ContactType = CInt(dbRow("ContactType"))
                ContactRec.ContactID = CStr(dbRow("ContactID"))
                ContactRec.Company = CStr(dbRow("Company"))
                ContactRec.Addr1 = CStr(dbRow("Addr1"))
                ContactRec.Addr2 = CStr(dbRow("Addr2"))
                ContactRec.Addr3 = CStr(dbRow("Addr3"))
                ContactRec.City = CStr(dbRow("City"))
                ContactRec.State = CStr(dbRow("State"))
                ContactRec.Country = CStr(dbRow("Country"))
                ContactRec.ZipCode = CStr(dbRow("ZipCode"))
                ContactRec.MainPhone = CStr(dbRow("MainPhone"))
                ContactRec.MainMail = CStr(dbRow("MainMail"))
                ContactRec.Website = CStr(dbRow("Website"))
                ContactRec.BusName = CStr(dbRow("BusName"))
                ContactRec.BusPhone = CStr(dbRow("BusPhone"))
                ContactRec.BusMobile = CStr(dbRow("BusMobile"))
                ContactRec.BusMail = CStr(dbRow("BusMail"))
                ContactRec.TechName = CStr(dbRow("TechName"))
                ContactRec.TechPhone = CStr(dbRow("TechPhone"))
                ContactRec.TechMobile = CStr(dbRow("TechMobile"))
                ContactRec.TechMail = CStr(dbRow("TechMail"))
                RetVal = True

            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return RetVal
        End Try

    End Function

#End Region

End Class
