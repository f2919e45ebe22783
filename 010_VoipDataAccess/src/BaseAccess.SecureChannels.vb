' Keeps the per-device security tables in line with the device records and their feature sets, and
' reads and edits the group permission bitmaps. SecureChannels_Synchronize loads the loaded boxes
' together with their SECURECHANNELS, SECUREPORTS, SECUREBOXES and SECUREIDS rows into one
' DataSet. It deletes or adds rows per channel, hands out new secure IDs for new ports, and then
' writes each changed table back through command builders. The two channel update methods flip one
' flag with a conditional UPDATE and fall back to a count query. The group-map methods treat each
' SECUREGROUPMAPS row as a 64-bit map, where a secure ID sits in row MapNum = ID \ 64 at bit ID
' Mod 64.
Imports Nortavio.Common
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataSupport.MiscSupport
Imports VoipDataAccess.DataSupport.DbAccessor
Imports VoipDataAccess.DataSupport.BoxSynchSupport
Imports VoipDataAccess.DataItems
Imports System.Data.Common

Partial Public Class BaseAccess
  Inherits VoipDataAccess.AccessHost

  '----------------------------------------------------------------------------------------------

  '----------------------------------------------------------------------------------------------

#Region "Private Methods"

  ''' <summary>
  ''' Brings the secure rows of every loaded box, or only of SingleMac when one is given, into line
  ''' with the box's channel count and its secure source and destination features. Returns False if
  ''' the system record can't be read, if no free secure ID is left for a new port, or on any
  ''' exception. Returns True with no work when security is off.
  ''' </summary>
  Private Function SecureChannels_Synchronize(ByVal SingleMac As String, ByVal FeatSets As Dictionary(Of String, FeatureSet)) As Boolean

    Dim AllisWell As Boolean
    Dim CurrChan As Integer
    Dim SQL As String
    Dim BoxTabName As String
    Dim BoxCondition As String
    Dim SBoxesTab As String
    Dim SPortsTab As String
    Dim SChannelTab As String
    Dim SIDsTab As String
    Dim SBoxSQL As String
    Dim SPortSQL As String
    Dim SChaneSQL As String
    Dim SIDSSQL As String
    Dim SystemRec As dbSecureSystem = Nothing
    Dim ReqQty As Integer
    Dim TstChan As Integer
    Dim MacTypes As HashSet(Of Integer)
    Dim SidSet As HashSet(Of Integer)

    Try

      AllisWell = True
      ' The system record supplies both the UseSecurity switch and every default value written
      ' into new channel, port and ID rows below.
      If (SecureSystem_GetItem(SystemRec) = False) Then
        AllisWell = False
      Else

        If (SystemRec.UseSecurity = True) Then

          BoxTabName = "BOXES"
          SIDsTab = "SECUREIDS"
          SBoxesTab = "SECUREBOXES"
          SPortsTab = "SECUREPORTS"
          SChannelTab = "SECURECHANNELS"

          Dim GotNewID As Boolean
          Dim CurrID As Integer
          Dim CurrStamp As String
          Dim CurrMac As String
          Dim DeviceType As Integer
          Dim DeviceStat As Integer
          Dim DeviceChans As Integer
          Dim WasVerified As Boolean
          Dim SecureDest As Boolean
          Dim SecureSource As Boolean
          Dim HasOverride As Boolean
          Dim BoxDeep As Boolean
          Dim ChangedBox As Boolean
          Dim ChangedPort As Boolean
          Dim ChangedChan As Boolean
          Dim WasDropped As Boolean
          Dim StampErr As Boolean
          Dim AddedSourceID As Boolean
          Dim AddedDestID As Boolean
          Dim BErr As Boolean

          Dim RowPos As Integer
          Dim ChanNum As Integer

          Dim SrcChanDone() As Boolean

          Dim BoxRow As DataRow
          Dim DestRow As DataRow
          Dim WorkRows() As DataRow

          Dim FeatSet As FeatureSet
          Dim CurrVers As Version

          Dim SecureIDs As HashSet(Of Integer)

          ChangedBox = False
          ChangedPort = False
          ChangedChan = False
          HasOverride = False

          AddedSourceID = False
          AddedDestID = False
          WasDropped = False

          ' Only boxes whose ScanState is StateLoaded are synchronised. With a MAC given, only that
          ' device and its secure rows are loaded.
          If String.IsNullOrWhiteSpace(SingleMac) = False Then
            ' FixString is applied to the MAC before it goes into the literal, and the same filter
            ' is rebuilt below for each secure table.
            BoxCondition = "SELECT * FROM BOXES WHERE " &
                           "(ScanState=" & CType(ScanStates.StateLoaded, Integer) & ") AND " &
                           "(MacNum='" & FixString(SingleMac) & "')"
          Else
            BoxCondition = "SELECT * FROM BOXES WHERE " &
                           "(ScanState=" & CType(ScanStates.StateLoaded, Integer) & ") " &
                           "ORDER BY MacNum"
          End If

          Using MACS As New DataSet

            Using BOXDA As DbDataAdapter = GetDbDataAdapter(BoxCondition)
              ' FillSchema runs before Fill so the tables carry their key information. The command
              ' builders below need that key to derive the insert, update and delete commands.
              BOXDA.FillSchema(MACS, SchemaType.Source, BoxTabName)
              BOXDA.Fill(MACS, BoxTabName)

              ' With no loaded box, nothing further is read or written, and the method still
              ' returns True.
              If (MACS.Tables(BoxTabName).Rows.Count > 0) Then

                If String.IsNullOrWhiteSpace(SingleMac) = False Then
                  ' BoxCondition is reused here as a WHERE clause for the secure tables. With no
                  ' MAC it is empty, so all secure rows are loaded, including rows of boxes
                  ' outside StateLoaded. The box loop never visits those boxes, so their rows stay
                  ' untouched.
                  BoxCondition = "WHERE (MacNum='" & FixString(SingleMac) & "') "
                Else
                  BoxCondition = ""
                End If

                SBoxSQL = "SELECT * FROM SECUREBOXES " & BoxCondition & "ORDER BY MacNum"
                SPortSQL = "SELECT * FROM SECUREPORTS " & BoxCondition & "ORDER BY MacNum, Channel"
                SChaneSQL = "SELECT * FROM SECURECHANNELS " & BoxCondition & "ORDER BY MacNum, Channel"
                ' Every secure ID is loaded, whatever the MAC filter, so the free-ID search below
                ' sees IDs used by all devices.
                SIDSSQL = "SELECT * FROM SECUREIDS ORDER BY SecureID"

                Using SBOXDA As DbDataAdapter = GetDbDataAdapter(SBoxSQL)
                  Using SPORTDA As DbDataAdapter = GetDbDataAdapter(SPortSQL)
                    Using SCHANDA As DbDataAdapter = GetDbDataAdapter(SChaneSQL)
                      Using SIDSDA As DbDataAdapter = GetDbDataAdapter(SIDSSQL)
                        SBOXDA.FillSchema(MACS, SchemaType.Source, SBoxesTab)
                        SBOXDA.Fill(MACS, SBoxesTab)
                        SPORTDA.FillSchema(MACS, SchemaType.Source, SPortsTab)
                        SPORTDA.Fill(MACS, SPortsTab)
                        SCHANDA.FillSchema(MACS, SchemaType.Source, SChannelTab)
                        SCHANDA.Fill(MACS, SChannelTab)
                        SIDSDA.FillSchema(MACS, SchemaType.Source, SIDsTab)
                        SIDSDA.Fill(MACS, SIDsTab)

                        ' SidSet holds every ID already taken. IDs handed out in this run are
                        ' added to it as well, so two new ports never receive the same ID.
                        SidSet = New HashSet(Of Integer)
                        For Each DestRow In MACS.Tables(SIDsTab).Rows
                          CurrID = CInt(DestRow("SecureID"))
                          SidSet.Add(CurrID)
                        Next

                        ' Temp
                        CurrID = 8
                        ' One stamp value is built once and written to every box that needs it in
                        ' this run.
                        CurrStamp = Build_SecureStamp()

                        ' Each box is handled in two passes with the same pattern: first its
                        ' SECURECHANNELS rows, driven by SecureDest, then its SECUREPORTS rows,
                        ' driven by SecureSource. BoxDeep collects whether the box's secure stamp
                        ' must be refreshed.
                        For Each BoxRow In MACS.Tables(BoxTabName).Rows

                          FeatSet = Nothing

                          BErr = False
                          SecureDest = False
                          BoxDeep = False
                          WasDropped = False
                          HasOverride = False
                          StampErr = False

                          CurrMac = CStr(BoxRow("MacNum"))
                          DeviceType = CInt(BoxRow("DevType"))
                          DeviceStat = CInt(BoxRow("ScanState"))
                          DeviceChans = CInt(BoxRow("Channels"))
                          WasVerified = CBool(BoxRow("WasVerified"))

                          CurrVers = Boxes_BuildSoftVers(BoxRow)

                          BoxCondition = "MacNum='" & FixString(CurrMac) & "'"

                          ' A sample device is treated like a verified one when deciding whether
                          ' rows of an unsupported feature are deleted.
                          HasOverride = DeviceInfo.IsSampleDevice(CurrMac)

                          ' Without a feature set for this MAC, FeatSet stays Nothing and
                          ' HasFeature is asked with only the device type and software version.
                          If ((FeatSets IsNot Nothing) AndAlso (FeatSets.ContainsKey(CurrMac) = True)) Then
                            FeatSet = FeatSets(CurrMac)
                          End If

                          ' SrcChanDone gets one slot per channel, 0 to DeviceChans - 1, and
                          ' records which channels already have a row. With zero channels it stays
                          ' Nothing, and every later use is guarded by DeviceChans > 0.
                          SrcChanDone = Nothing
                          If (DeviceChans > 0) Then
                            ReDim SrcChanDone(DeviceChans - 1)
                          End If

                          SecureDest = DEVINFO(DeviceType).SecureDest.HasFeature(FeatSet, CurrVers)

                          WorkRows = Nothing
                          ' Select returns only current rows of this MAC, so rows deleted earlier
                          ' in the run are not seen again.
                          WorkRows = MACS.Tables(SChannelTab).Select(BoxCondition)

                          If (WorkRows.Length > 0) Then

                            For RowPos = 0 To WorkRows.Length - 1

                              WasDropped = False

                              DestRow = WorkRows(RowPos)
                              ' Example: DeviceChans = 4 and rows exist for channels 0, 2 and 5.
                              ' Row 5 is deleted, and rows 0 and 2 are marked done. If SecureDest
                              ' holds, rows for channels 1 and 3 are inserted with the system
                              ' defaults.
                              CurrChan = CInt(DestRow("Channel"))

                              ' Mark for deletion
                              ' Never a channel 0
                              If (CurrChan >= DeviceChans) Then
                                WasDropped = True
                                BoxDeep = True
                              ElseIf (SecureDest = False) Then
                                ' Doesn't support secure destination
                                BoxDeep = True
                                ' When the feature is missing on a device that is neither verified
                                ' nor a sample, the row is kept and counted as done. BoxDeep is
                                ' still set, so the stamp is refreshed anyway.
                                If ((WasVerified Or HasOverride) = True) Then
                                  ' Not performed on older devices
                                  WasDropped = True
                                End If
                              End If

                              If (WasDropped = True) Then
                                DestRow.Delete()
                                ChangedChan = True
                              Else
                                ' In a range we want it
                                ' Ignore Channel 0, not supported for secure
                                If ((DeviceChans > 0) AndAlso (CurrChan >= LBound(SrcChanDone) And CurrChan <= UBound(SrcChanDone))) Then
                                  SrcChanDone(CurrChan) = True
                                End If
                              End If

                            Next

                          End If

                          ' Only missing channels get a row, and only when the device supports
                          ' secure destination. Adding channel rows does not set BoxDeep, so
                          ' insertions alone leave the stamp as it was.
                          If ((SecureDest = True) AndAlso (DeviceChans > 0)) Then

                            ' Insert records that do no exist.
                            For ChanNum = 0 To DeviceChans - 1
                              If (SrcChanDone(ChanNum) = False) Then
                                DestRow = MACS.Tables(SChannelTab).NewRow
                                DestRow("MacNum") = CurrMac
                                DestRow("Channel") = ChanNum
                                DestRow("SuperDest") = SystemRec.DefDestChannel
                                DestRow("AcceptInsecure") = SystemRec.DefAcceptInsecure
                                MACS.Tables(SChannelTab).Rows.Add(DestRow)
                                ChangedChan = True
                              End If
                            Next

                          End If

                          ' Ports

                          If (DeviceChans > 0) Then
                            ' ReDim without Preserve hands the port pass a fresh all-False array,
                            ' so the channel marks do not carry over.
                            ReDim SrcChanDone(DeviceChans - 1)
                          Else
                            SrcChanDone = Nothing
                          End If

                          ' The port pass repeats the channel rules with SecureSource:
                          ' out-of-range rows are deleted, and rows of an unsupported feature are
                          ' deleted only for verified or sample devices.
                          SecureSource = DEVINFO(DeviceType).SecureSource.HasFeature(FeatSet, CurrVers)

                          WorkRows = Nothing
                          WorkRows = MACS.Tables(SPortsTab).Select(BoxCondition)

                          If (WorkRows.Length > 0) Then

                            For RowPos = 0 To WorkRows.Length - 1

                              WasDropped = False

                              DestRow = WorkRows(RowPos)
                              CurrChan = CInt(DestRow("Channel"))

                              ' Mark for deletion
                              ' Never a channel 0
                              If (CurrChan >= DeviceChans) Then
                                WasDropped = True
                                BoxDeep = True
                              ElseIf (SecureSource = False) Then
                                BoxDeep = True
                                If ((WasVerified Or HasOverride) = True) Then
                                  ' Not performed on older devices
                                  WasDropped = True
                                End If
                              End If

                              If (WasDropped = True) Then
                                DestRow.Delete()
                                ChangedPort = True
                              Else
                                ' In a range we want it
                                ' Ignore Channel 0, not supported for secure
                                If ((DeviceChans > 0) AndAlso (CurrChan >= LBound(SrcChanDone) And CurrChan <= UBound(SrcChanDone))) Then
                                  SrcChanDone(CurrChan) = True
                                End If
                              End If

                            Next

                          End If

                          If ((SecureSource = True) AndAlso (DeviceChans > 0)) Then

                            ' Insert records that do no exist.  For any new ports being added
                            ' find or create a new SecureID.
                            For ChanNum = 0 To DeviceChans - 1
                              If (SrcChanDone(ChanNum) = False) Then
                                GotNewID = False
                                ' Walks up from CurrID to the first ID not in SidSet. Example:
                                ' with 8, 9 and 11 taken, the first new port gets 10, and the next
                                ' search skips 11 and gives 12.
                                While (GotNewID = False)
                                  If (SidSet.Contains(CurrID) = False) Then
                                    GotNewID = True
                                  Else

                                    ' The loop stops at Integer.MaxValue so that CurrID += 1
                                    ' cannot overflow. If that last ID is also taken, no ID is
                                    ' found.
                                    If (CurrID >= Integer.MaxValue) Then
                                      Exit While
                                    End If
                                    CurrID += 1

                                  End If
                                End While
                                ' A port that gets no ID is skipped and the method will return
                                ' False. The loop still goes on, and the rows added so far are
                                ' still written back.
                                If (GotNewID = False) Then
                                  AllisWell = False
                                  BErr = True
                                Else
                                  BoxDeep = True
                                  ' Each new port gets its own SECUREIDS row of type Source, with
                                  ' the system's default SuperSource value, before its SECUREPORTS
                                  ' row that refers to it.
                                  DestRow = MACS.Tables(SIDsTab).NewRow
                                  DestRow("SecureID") = CurrID
                                  DestRow("SecureType") = SecureTypes.Source
                                  DestRow("SuperSource") = SystemRec.DefSourceChannel
                                  MACS.Tables(SIDsTab).Rows.Add(DestRow)
                                  AddedSourceID = True
                                  DestRow = MACS.Tables(SPortsTab).NewRow
                                  DestRow("MacNum") = CurrMac
                                  DestRow("Channel") = ChanNum
                                  DestRow("SecureID") = CurrID
                                  DestRow("AllowOverride") = SystemRec.DefAllowOverride
                                  DestRow("RequireID") = SystemRec.DefRequireID
                                  DestRow("UserOverPort") = SystemRec.DefUserOverPort
                                  MACS.Tables(SPortsTab).Rows.Add(DestRow)
                                  ChangedPort = True
                                  SidSet.Add(CurrID)
                                  ' CurrID stays at Integer.MaxValue once reached. The next search
                                  ' then finds it in SidSet and fails, instead of overflowing.
                                  If (CurrID < Integer.MaxValue) Then
                                    CurrID += 1
                                  End If
                                End If
                              End If
                            Next

                          End If

                          ' The stamp is written only into an existing SECUREBOXES row, and only
                          ' into the first match. A box without such a row gets no stamp and no
                          ' new row.
                          If (BoxDeep = True) Then

                            WorkRows = Nothing
                            WorkRows = MACS.Tables(SBoxesTab).Select(BoxCondition)

                            If (WorkRows.Length > 0) Then

                              DestRow = WorkRows(0)
                              DestRow("SecureStamp") = CurrStamp
                              ChangedBox = True

                            End If

                          End If

                        Next

                        ' Only an update command is built for SECUREBOXES, because this method
                        ' only changes the stamps of rows it loaded.
                        If (ChangedBox = True) Then
                          Using CB As DbCommandBuilder = GetDbCommandBuilder(SBOXDA)
                            SBOXDA.UpdateCommand = CB.GetUpdateCommand()
                            PerformUpdate(SBOXDA, MACS.Tables(SBoxesTab))
                          End Using
                        End If

                        ' The new ID rows are written before the ports, so the IDs that new ports
                        ' refer to are already stored when the ports are written.
                        If (AddedSourceID = True) Then
                          ' Store the new source ID
                          Using CB As DbCommandBuilder = GetDbCommandBuilder(SIDSDA)
                            SIDSDA.InsertCommand = CB.GetInsertCommand()
                            PerformUpdate(SIDSDA, MACS.Tables(SIDsTab))
                          End Using
                        End If

                        ' Ports and channels are only inserted or deleted here, never modified, so
                        ' no update command is built for them.
                        If (ChangedPort = True) Then
                          ' Store the new ports
                          Using CB As DbCommandBuilder = GetDbCommandBuilder(SPORTDA)
                            SPORTDA.InsertCommand = CB.GetInsertCommand()
                            SPORTDA.DeleteCommand = CB.GetDeleteCommand()
                            PerformUpdate(SPORTDA, MACS.Tables(SPortsTab))
                          End Using
                        End If

                        If (ChangedChan = True) Then
                          Using CB As DbCommandBuilder = GetDbCommandBuilder(SCHANDA)
                            SCHANDA.InsertCommand = CB.GetInsertCommand()
                            SCHANDA.DeleteCommand = CB.GetDeleteCommand()
                            PerformUpdate(SCHANDA, MACS.Tables(SChannelTab))
                          End Using
                        End If
                      End Using
                    End Using
                  End Using
                End Using

              End If

            End Using ' BOXDA

          End Using ' MACS

        End If

      End If

      Return AllisWell

    Catch ex As Exception
      ' Any failure while loading or writing ends the whole run with False. Tables already written
      ' by then keep their changes.
      Trace.WriteLine(ex.ToString)
      Return False
    End Try

  End Function

#End Region

#Region "SECUREGROUPS Methods"

#Region "SecureChannels"

  ''' <summary>
  ''' Sets AcceptInsecure on one channel row. Returns True if the row now holds the requested value,
  ''' and sets RecsChanged only when this call changed it. Returns False if the channel has no row
  ''' or an error occurs.
  ''' </summary>
  Public Function SecureChannels_UpdateAcceptInsecure(ByVal ChanRec As dbSecureChannel, ByRef RecsChanged As Boolean) As Boolean

    Dim RetVal As Boolean
    Dim PreClause As String
    Dim SQL As String

    Try

      RetVal = False
      RecsChanged = False

      ' The extra condition that the column still holds the opposite value makes the UPDATE touch
      ' the row only when the value really changes. One affected row therefore means a real
      ' change.
      SQL = "UPDATE SECURECHANNELS SET " &
            "AcceptInsecure=" & FixBool(ChanRec.AcceptInsecure) & " " &
             "WHERE (MacNum='" & FixString(ChanRec.MacNum) & "') AND (Channel=" & ChanRec.Channel & ") AND " &
                    BoolCond("AcceptInsecure", (Not ChanRec.AcceptInsecure))
      If (PerformCommand(SQL) = 1) Then
        ' We we good. Completed successfully.
        RetVal = True
        RecsChanged = True
      Else
        ' Determine if we are as expected, maybe the channel does not exist.
        SQL = "SELECT COUNT(*) FROM SECURECHANNELS " &
               "WHERE (MacNum='" & FixString(ChanRec.MacNum) & "') AND (Channel=" & ChanRec.Channel & ")"
        ' Zero affected rows with an existing channel means the value was already set, which
        ' counts as success with RecsChanged False. Any count other than 1, such as two duplicate
        ' rows updated, also ends up in this check.
        If (ExecuteIntQuery(SQL) > 0) Then
          RetVal = True
        End If
      End If

      Return RetVal

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return RetVal
    End Try

  End Function

  ''' <summary>
  ''' Same pattern as SecureChannels_UpdateAcceptInsecure, applied to SuperDest. A real change gives
  ''' True and RecsChanged, an unchanged existing row gives True alone, and a missing row or an
  ''' error gives False.
  ''' </summary>
  Public Function SecureChannels_UpdateSuperDest(ByVal ChanRec As dbSecureChannel, ByRef RecsChanged As Boolean) As Boolean

    Dim RetVal As Boolean
    Dim PreClause As String
    Dim SQL As String

    Try

      RetVal = False
      RecsChanged = False

      SQL = "UPDATE SECURECHANNELS SET " &
            "SuperDest=" & FixBool(ChanRec.SuperDest) & " " &
             "WHERE (MacNum='" & FixString(ChanRec.MacNum) & "') AND (Channel=" & ChanRec.Channel & ") AND " &
                    BoolCond("SuperDest", (Not ChanRec.SuperDest))
      If (PerformCommand(SQL) = 1) Then
        ' We we good. Completed successfully.
        RetVal = True
        RecsChanged = True
      Else
        ' Determine if we are as expected, maybe the channel does not exist.
        SQL = "SELECT COUNT(*) FROM SECURECHANNELS " &
               "WHERE (MacNum='" & FixString(ChanRec.MacNum) & "') AND (Channel=" & ChanRec.Channel & ")"
        If (ExecuteIntQuery(SQL) > 0) Then
          RetVal = True
        End If
      End If

      Return RetVal

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return RetVal
    End Try

  End Function

#End Region

#Region "SecureGroupMaps"

  ''' <summary>
  ''' Zeroes both halves of every map row of the group and keeps the rows themselves, so the group
  ''' has no IDs left without losing its rows.
  ''' </summary>
  Public Function SecureGroupMaps_Clear(ByVal GroupID As String) As Boolean

    Dim SQL As String

    Try

      SQL = "UPDATE SECUREGROUPMAPS SET " &
            "HighMap=0, " &
            "LowMap=0 " &
            "WHERE (GroupID='" & FixString(GroupID) & "')"
      ' The affected row count is ignored, so a group with no rows still returns True.
      PerformCommand(SQL)

      Return True

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Makes DestSecureID's permission bit in every group match SrcSecureID's bit, so the destination
  ''' ID ends up allowed in exactly the groups where the source ID is. Afterwards it refreshes the
  ''' secure stamps that depend on the destination ID.
  ''' </summary>
  Public Function SecureGroupMaps_Copy(ByVal SrcSecureID As Integer, ByVal DestSecureID As Integer, ByRef RecsChanged As Boolean) As Boolean

    Dim RetVal As Boolean
    Dim SQL As String
    Dim TempID As String
    Dim ScanID As String
    Dim SrcMapNum As Integer
    Dim DestMapNum As Integer
    Dim SrcMapBit As Integer
    Dim DestMapBit As Integer
    Dim SrcTestMap As ULong
    Dim DestTestMap As ULong
    Dim NewMap As ULong
    Dim CurrMap As ULong
    Dim UseAdd As Boolean
    Dim ChangedIDs As Boolean
    Dim ChangedMap As Boolean
    Dim SrcRow As DataRow
    Dim DestRow As DataRow
    Dim FoundRows() As DataRow
    Dim ThatID As dbSecureID = Nothing

    Dim NewMaps As HashSet(Of String)

    Try

      RetVal = True
      RecsChanged = False
      ChangedIDs = False

      NewMaps = New HashSet(Of String)

      ' Example: ID 130 gives MapNum 2 and bit 2, so its test mask is 4. Math.Pow returns a
      ' Double, and for bits 0 to 63 the conversion to ULong is exact.
      SrcMapNum = SrcSecureID \ 64
      SrcMapBit = SrcSecureID Mod 64
      SrcTestMap = CType(Math.Pow(2, SrcMapBit), ULong)

      SQL = "SELECT * FROM SECUREGROUPMAPS WHERE " &
             "(MapNum=" & SrcMapNum & ") " &
             "ORDER BY GroupID"

      Using SrcTab As New DataTable("SOURCEMAPS")
        Using SMAPDA As DbDataAdapter = GetDbDataAdapter(SQL)
          SMAPDA.FillSchema(SrcTab, SchemaType.Source)
          SMAPDA.Fill(SrcTab)

          DestMapNum = DestSecureID \ 64
          DestMapBit = DestSecureID Mod 64
          DestTestMap = CType(Math.Pow(2, DestMapBit), ULong)

          SQL = "SELECT * FROM SECUREGROUPMAPS WHERE " &
                 "(MapNum=" & DestMapNum & ") " &
                 "ORDER BY GroupID"

          Using DestTab As New DataTable("DESTMAPS")
            Using DMAPDA As DbDataAdapter = GetDbDataAdapter(SQL)
              DMAPDA.FillSchema(DestTab, SchemaType.Source)
              DMAPDA.Fill(DestTab)

              ' Every group with a map row for the source's MapNum is visited, whether or not its
              ' source bit is set. This is needed so that a clear source bit also clears the
              ' destination bit.
              For Each SrcRow In SrcTab.Rows

                ChangedMap = False
                TempID = CStr(SrcRow("GroupID"))
                UseAdd = ((Security_ReadMap(SrcRow) And SrcTestMap) > 0)

                NewMaps.Add(TempID)

                FoundRows = Nothing
                SQL = "GroupID='" & FixString(TempID) & "'"
                FoundRows = DestTab.Select(SQL)

                ' A group with no row for the destination's MapNum gets a new row starting from
                ' map 0. The row is written and added even when the bit stays clear, so it may be
                ' stored as all zero.
                If (FoundRows.Length = 0) Then
                  CurrMap = 0
                  ChangedMap = True
                  ChangedIDs = True
                  DestRow = DestTab.NewRow
                  DestRow("GroupID") = TempID
                  DestRow("MapNum") = DestMapNum
                Else

                  ' Destination
                  DestRow = FoundRows(0)
                  ' Destination
                  CurrMap = Security_ReadMap(DestRow)

                End If

                If (UseAdd = True) Then
                  ' Add
                  NewMap = CurrMap Or DestTestMap
                Else
                  ' Remove
                  NewMap = CurrMap And (ULong.MaxValue - DestTestMap)
                End If

                ' RecsChanged becomes True only when a map value or a new row really differs from
                ' what is stored. It alone decides whether anything is written or stamped below.
                If ((ChangedMap = True) Or (CurrMap <> NewMap)) Then
                  Security_WriteMap(DestRow, NewMap)
                  RecsChanged = True
                End If

                If (ChangedMap = True) Then
                  DestTab.Rows.Add(DestRow)
                End If

              Next

              ' Destination rows still Unchanged were not touched by the first loop. If their
              ' group has no source row at all, the source ID counts as absent there, and the
              ' destination bit is cleared.
              For Each DestRow In DestTab.Rows
                If (DestRow.RowState = DataRowState.Unchanged) Then
                  TempID = CStr(DestRow("GroupID"))
                  If (NewMaps.Contains(TempID) = False) Then

                    ' Destination
                    CurrMap = Security_ReadMap(DestRow)
                    ' Return the Dest Test to a removed group
                    NewMap = CurrMap And (ULong.MaxValue - DestTestMap)

                    If (CurrMap <> NewMap) Then
                      Security_WriteMap(DestRow, NewMap)
                      RecsChanged = True
                    End If
                  End If
                End If
              Next

              ' Without any change, nothing is written, no stamp is touched, and the method
              ' returns True.
              If (RecsChanged = True) Then
                Using CB As DbCommandBuilder = GetDbCommandBuilder(DMAPDA)
                  DMAPDA.InsertCommand = CB.GetInsertCommand()
                  DMAPDA.UpdateCommand = CB.GetUpdateCommand()
                  PerformUpdate(DMAPDA, DestTab)
                End Using

                If (SecureIDS_GetItem(DestSecureID, ThatID) = False) Then
                  RetVal = False
                Else
                  ' A destination-type ID, or any newly added map row, refreshes the stamp of
                  ' every secure-destination device. A source-type ID only refreshes the box whose
                  ' port holds that ID.
                  If ((ThatID.SecureType = SecureTypes.Dest) Or (ChangedIDs = True)) Then
                    ' Ensure that the secure stamp is updated
                    If (SecureBoxes_SetSecureStamp(DevConditionTypes.SecureDest) = False) Then
                      RetVal = False
                    End If
                  ElseIf (ThatID.SecureType = SecureTypes.Source) Then
                    SQL = "SELECT MacNum FROM SECUREPORTS WHERE " &
                          "(SecureID=" & DestSecureID & ")"
                    ScanID = ExecuteStrQuery(SQL)
                    ' Len gives 0 for both an empty string and Nothing, so an ID used by no port
                    ' skips the stamp without failing.
                    If (Len(ScanID) > 0) Then
                      If (SecureBoxes_SetSecureStamp(ScanID) = False) Then
                        RetVal = False
                      End If
                    End If
                  End If
                End If
              End If

            End Using ' DMAPDA
          End Using ' DestTab
        End Using ' SMAPDA
      End Using ' SrcTab

      Return RetVal

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Expands every non-zero map row of one group into one entry per set bit, keyed by secure ID,
  ''' with DialAllowed set. IDs that are absent from the result are not allowed for the group.
  ''' </summary>
  Public Function SecureGroupMaps_GetPermByGroup(ByVal GroupID As String, ByRef PermRecs As Dictionary(Of Integer, dbPermGroup)) As Boolean

    Dim RetVal As Boolean
    Dim SQL As String
    Dim CurrBit As Integer
    Dim MapNum As Integer
    Dim CurrVal As ULong
    Dim TestVal As ULong
    Dim CurrRow As DataRow
    Dim ThatGrp As dbPermGroup
    Dim ThatID As Integer

    Try

      RetVal = False

      PermRecs = New Dictionary(Of Integer, dbPermGroup)

      SQL = "SELECT * FROM SECUREGROUPMAPS WHERE " &
            "((HighMap > 0) OR (LowMap > 0)) AND " &
            "(GroupID='" & FixString(GroupID) & "') " &
            "ORDER BY MapNum"

      Using SqlRows As DataTable = FillDataTable("SECUREGROUPMAPS", SQL, True)

        For Each CurrRow In SqlRows.Rows

          MapNum = CInt(CurrRow("MapNum"))
          CurrVal = Security_ReadMap(CurrRow)

          ' Example: MapNum 1 with bit 5 set gives ID 1 * 64 + 5 = 69. Two rows with the same
          ' MapNum would add the same key twice. Dictionary.Add then throws, and the method
          ' returns False.
          For CurrBit = 0 To 63
            TestVal = CType(Math.Pow(2, CurrBit), ULong)
            If ((CurrVal And TestVal) <> 0) Then
              ThatID = (MapNum * 64) + CurrBit
              ThatGrp = New dbPermGroup
              ThatGrp.GroupID = GroupID
              ThatGrp.SecureID = ThatID
              ThatGrp.DialAllowed = True
              PermRecs.Add(ThatID, ThatGrp)
            End If
          Next

        Next

        RetVal = True

      End Using

      Return RetVal

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return RetVal
    End Try

  End Function

  ''' <summary>
  ''' Lists every group whose map has the bit of SecureID set, keyed by GroupID. An ID of 0 or below
  ''' returns False with an empty dictionary, and no query is run.
  ''' </summary>
  Public Function SecureGroupMaps_GetPermByID(ByVal SecureID As Integer, ByRef PermRecs As Dictionary(Of String, dbPermGroup)) As Boolean

    Dim RetVal As Boolean
    Dim SQL As String
    Dim CurrID As ULong
    Dim TempID As String
    Dim CurrMap As ULong
    Dim TestID As ULong
    Dim MapBit As Integer
    Dim MapNum As Integer
    Dim CurrRow As DataRow
    Dim ThisRec As dbPermGroup

    Try

      RetVal = False

      PermRecs = New Dictionary(Of String, dbPermGroup)

      If (SecureID > 0) Then

        MapNum = SecureID \ 64
        MapBit = SecureID Mod 64

        ' Only the row number MapNum = SecureID \ 64 can hold this ID, so the query reads only
        ' that map row of each group.
        SQL = "SELECT * FROM SECUREGROUPMAPS WHERE " &
               "((HighMap > 0) OR (LowMap > 0)) AND " &
               "(MapNum=" & MapNum & ") " &
               "ORDER BY GroupID"

        Using SqlRows As DataTable = FillDataTable("SECUREGROUPMAPS", SQL, True)

          For Each CurrRow In SqlRows.Rows
            CurrMap = Security_ReadMap(CurrRow)
            TestID = CType(System.Math.Pow(2, MapBit), ULong)
            If ((CurrMap And TestID) <> 0) Then
              TempID = CStr(CurrRow("GroupID"))
              ThisRec = New dbPermGroup
              ThisRec.GroupID = TempID
              ThisRec.SecureID = SecureID
              ThisRec.DialAllowed = True
              ' A group with two rows for the same MapNum would add its GroupID twice. The
              ' exception is caught, and the method returns False.
              PermRecs.Add(TempID, ThisRec)
            End If
          Next

          RetVal = True

        End Using

      End If

      Return RetVal

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return RetVal
    End Try

  End Function

  ''' <summary>
  ''' Returns every map row as stored, including rows whose map is zero, ordered by group and then
  ''' by map number, with both halves combined by Security_ReadMap into one 64-bit value.
  ''' </summary>
  Public Function SecureGroupMaps_GetAll(ByRef MapRecs As List(Of dbSecureGroupMap)) As Boolean

    Dim RetVal As Boolean
    Dim SQL As String
    Dim ThisRec As dbSecureGroupMap
    Dim MapRow As DataRow

    Try

      RetVal = False

      MapRecs = New List(Of dbSecureGroupMap)

      SQL = "SELECT * FROM SECUREGROUPMAPS ORDER BY GroupID, MapNum"

      Using SqlRows As DataTable = FillDataTable("SECUREGROUPMAPS", SQL)

        For Each MapRow In SqlRows.Rows

          ThisRec = New dbSecureGroupMap

          ThisRec.GroupID = CStr(MapRow("GroupID"))
          ThisRec.MapNum = CInt(MapRow("MapNum"))
          ThisRec.SecureMap = Security_ReadMap(MapRow)
          MapRecs.Add(ThisRec)

        Next

        RetVal = True

      End Using

      Return RetVal

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return RetVal
    End Try

  End Function

#End Region

#End Region

End Class
