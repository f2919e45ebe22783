' Keeps per-channel dialing permission bitmaps. Each SECURECHANNELMAPS row holds a 64-bit map for
' one box MacNum, channel and MapNum, and a securable ID selects map ID \ 64 and bit ID Mod 64.
' SecureChannelMaps_SetPermByID sets or clears one securable's bit across the given channels,
' while SecureChannelMaps_Synchronize rebuilds every channel's maps from the AllMaps and SuperMaps
' arrays. Both load rows into a DataTable, edit them in memory, write back through command-builder
' commands and PerformUpdate, and then change the SecureStamp of each affected box in SECUREBOXES.
' The SecureChannels_ methods insert, update, delete and read SECURECHANNELS rows, joined to
' SECUREBOXES and CHANNELS for box names, dial codes and descriptions.
Imports System.Data
Imports System.Data.Common
Imports Nortavio.Common

Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataItems


Partial Public Class BaseAccess
  Inherits AccessHost


#Region "SecureChannelMaps Methods"


  'SECURECHANNELMAPS Methods

  Private Const cTblSecureChannelMaps As String = "SECURECHANNELMAPS"


  ''' <summary>
  ''' Sets or clears bit SecureID Mod 64 in map number SecureID \ 64 for each box/channel in
  ''' PermRecs, creating map rows as needed. MapsAdded becomes True only when a new row was created,
  ''' not when an existing one changed. Returns False if an exception is thrown or the box stamp
  ''' update fails, else True.
  ''' </summary>
  Public Function SecureChannelMaps_SetPermByID(ByVal SecureID As Integer, ByVal PermRecs As List(Of dbPermChannel), ByRef MapsAdded As Boolean) As Boolean
    'Returns any maps added in MapsAdded

    Try
      Dim RtnVal As Boolean = True
      MapsAdded = False
      ' A null or empty list or a non-positive SecureID leaves nothing to do, and the call still
      ' reports success.
      If (PermRecs Is Nothing OrElse PermRecs.Count <= 0 Or SecureID <= 0) Then Return RtnVal

      'Get supermap from securable id
      Dim SuperMap As Integer = SecureID \ 64
      ' Example: SecureID 130 gives SuperMap 2, TestIdx 2 and TestVal 4, so only bit 2 of map row
      ' 2 is touched. TestIdx stays within 0 to 63 because SecureID is positive, and 2^63 still
      ' fits a ULong.
      Dim TestIdx As Integer = SecureID Mod 64
      Dim TestVal As ULong = CULng(2 ^ TestIdx)

      'Open our channel maps table
      Dim BoxMacs As New HashSet(Of String)
      ' Only rows of this one map number are loaded, so the MacNum/Channel lookup below lands on
      ' this map number's row; the first match is used.
      Dim ChanSel As String = "SELECT * FROM " & cTblSecureChannelMaps & " WHERE (MapNum=" & SuperMap & ") ORDER BY MacNum, Channel"
      Using DTChanMaps As New DataTable(cTblSecureChannelMaps)
        Using DA As DbDataAdapter = GetDbDataAdapter(ChanSel)
          DA.FillSchema(DTChanMaps, SchemaType.Source)
          DA.Fill(DTChanMaps)

          Dim WorkingRec As Boolean
          Dim Instr As Integer
          Dim MacNum As String
          Dim Channel As Integer
          Dim ChanID As Integer
          Dim ChanMap As ULong
          Dim NewMap As ULong
          'Run through our records, adding or updating entry for securableid
          For Instr = 0 To PermRecs.Count - 1
            WorkingRec = False
            MacNum = PermRecs(Instr).MacNum
            Channel = PermRecs(Instr).Channel
            ChanID = PermRecs(Instr).SecureID
            ' Records with no MacNum, a negative channel or a SecureID other than the one being
            ' set are skipped without error.
            If (Len(MacNum) <= 0 Or Channel < 0 Or ChanID <> SecureID) Then Continue For

            Dim ExistRows() As DataRow = Nothing
            ChanSel = "(MacNum='" & FixString(MacNum) & "') AND (Channel=" & Channel & ")"
            ExistRows = DTChanMaps.Select(ChanSel)
            Dim WorkDR As DataRow
            ' A missing row starts from an empty map, so a grant sets only this bit and a deny
            ' still writes a zero map row.
            If (ExistRows.Length = 0) Then
              ChanMap = 0UL
              WorkingRec = True
              MapsAdded = True
              WorkDR = DTChanMaps.NewRow
              WorkDR("MacNum") = MacNum
              WorkDR("Channel") = Channel
              WorkDR("MapNum") = SuperMap
            Else
              WorkDR = ExistRows(0)
              ChanMap = Security_ReadMap(WorkDR)
            End If

            ' A grant ORs in the bit; a deny ANDs with every other bit, because MaxValue - TestVal
            ' equals the complement of TestVal. Example with TestVal 4: map 13 becomes 9 on deny,
            ' and 9 becomes 13 on grant.
            If (PermRecs(Instr).DialAllowed) Then
              NewMap = ChanMap Or TestVal
            Else
              NewMap = ChanMap And CType(ULong.MaxValue - TestVal, ULong)
            End If

            ' New rows are always written; existing rows only when the bit actually changed, so an
            ' unchanged grant leaves the box stamp alone.
            If (WorkingRec = True Or (ChanMap = NewMap) = False) Then
              Security_WriteMap(WorkDR, NewMap)

              'Added
              If (BoxMacs.Contains(MacNum) = False) Then BoxMacs.Add(MacNum)
            End If
            ' The row is attached to the table only after its map is written, so it enters as a
            ' complete Added row.
            If (WorkingRec) Then
              DTChanMaps.Rows.Add(WorkDR)
            End If
          Next Instr

          ' The database is touched only when some row changed; insert and update commands cover
          ' new and edited rows, and no delete command is built because rows are never removed
          ' here.
          If (BoxMacs.Count > 0) Then
            'Now update the stamps on the MacNums affected
            Using DBCmdBuilder As DbCommandBuilder = GetDbCommandBuilder(DA)
              DA.InsertCommand = DBCmdBuilder.GetInsertCommand
              DA.UpdateCommand = DBCmdBuilder.GetUpdateCommand
              PerformUpdate(DA, DTChanMaps)
            End Using

            ' A failure to restamp the boxes makes the result False even though the map rows were
            ' already saved.
            If (SecureBoxes_SetSecureStamp(BoxMacs) = False) Then RtnVal = False
          End If
        End Using
      End Using

      Return RtnVal
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Brings every SECURECHANNELS row's maps into line with AllMaps and SuperMaps, both indexed by
  ''' map number; SuperMaps is read at each AllMaps index. Returns True when nothing is thrown,
  ''' including when there are no channels.
  ''' </summary>
  Private Function SecureChannelMaps_Synchronize(ByVal AllMaps() As ULong, ByVal SuperMaps() As ULong) As Boolean
    'This one adds records to broaden any entries in SECURECHANNELMAPS that are not compatible with ULong array in AllMaps

    Try
      Dim RtnVal As Boolean = True
      ' One stamp value is built up front and given to every box touched in this run.
      Dim NewStamp As String = Build_SecureStamp()

      'Open our channels table and our channelmaps tables
      Dim ChanSelect As String = "SELECT * FROM SECURECHANNELS ORDER BY MacNum, Channel"
      Using DTChannels As New DataTable("SECURECHANNELS")
        Using DAChannels As DbDataAdapter = GetDbDataAdapter(ChanSelect)
          DAChannels.FillSchema(DTChannels, SchemaType.Source)
          DAChannels.Fill(DTChannels)

          If (DTChannels.Rows.Count > 0) Then
            'Open our boxes to collect server stamp
            Dim BoxSel As String = "SELECT A.* FROM SECUREBOXES AS A " &
             "WHERE (EXISTS (SELECT B.* FROM SECURECHANNELS AS B WHERE (B.MacNum=A.MacNum))) ORDER BY A.MacNum"
            ' Only boxes that own at least one channel are loaded, since only those can receive a
            ' new stamp.
            Using DTBoxes As New DataTable("SECUREBOXES")
              Using DABoxes As DbDataAdapter = GetDbDataAdapter(BoxSel)
                DABoxes.FillSchema(DTBoxes, SchemaType.Source)
                DABoxes.Fill(DTBoxes)

                'Open our channel maps
                Dim ChanMapSelect As String = "SELECT * FROM " & cTblSecureChannelMaps & " ORDER BY MacNum, Channel, MapNum"
                ' Maps are selected sorted by MacNum, Channel and MapNum; the per-channel walk
                ' below expects each channel's rows in ascending MapNum order.
                Using DTChanMaps As New DataTable(cTblSecureChannelMaps)
                  Using DAChanMaps As DbDataAdapter = GetDbDataAdapter(ChanMapSelect)
                    DAChanMaps.FillSchema(DTChanMaps, SchemaType.Source)
                    DAChanMaps.Fill(DTChanMaps)


                    'Parse our channels and adjust the maps
                    Dim Instr As Integer
                    Dim WorkingRec As Boolean
                    Dim MacNum As String
                    Dim LastBox As String = ""
                    Dim ChanNum As Integer
                    Dim SuperDest As Boolean
                    Dim ChanCount As Integer
                    Dim WorkDR As DataRow = Nothing
                    Dim WorkChanMap As ULong
                    Dim NewChanMap As ULong
                    Dim AddNewRec As Boolean
                    Dim MapsAdded As Boolean = False
                    Dim BoxStampSet As Boolean = False
                    'Parse our channels
                    For Each DRChan As DataRow In DTChannels.Rows
                      WorkingRec = False
                      MacNum = CType(DRChan("MacNum"), String)
                      ChanNum = CType(DRChan("Channel"), Integer)
                      SuperDest = CType(DRChan("SuperDest"), Boolean)
                      ChanCount = 0

                      'Get our channel map records for this box/channel
                      Dim XFilter As String = "(MacNum='" & FixString(MacNum) & "') AND (Channel=" & ChanNum & ")"
                      Dim DRMapRows() As DataRow = DTChanMaps.Select(XFilter)

                      'Enumerate our maps -- See if we exist
                      For iMap As Integer = 0 To UBound(AllMaps)
                        'Initialize
                        WorkChanMap = 0UL
                        ' ChanCount is a cursor into this channel's map rows: the row under it is
                        ' reused only when its MapNum equals iMap, and the cursor moves only after
                        ' a reuse. With rows for maps 0 and 2, map 1 gets a new row while the row
                        ' for map 2 waits for iMap 2.
                        AddNewRec = True
                        WorkDR = Nothing
                        'See if we already exist
                        If (DRMapRows.Length > 0) AndAlso (ChanCount < DRMapRows.Length) Then
                          'Get current channel map
                          WorkDR = DRMapRows(ChanCount)
                          If (CInt(WorkDR("MapNum")) = iMap) Then
                            AddNewRec = False
                            WorkChanMap = Security_ReadMap(WorkDR)
                          End If
                        End If

                        'Make our new channel map
                        NewChanMap = WorkChanMap
                        'Force current values to agree with allmap/supermap maps
                        NewChanMap = NewChanMap And AllMaps(iMap)
                        ' The existing map is masked by AllMaps, then SuperMaps bits are forced
                        ' on; super destinations also get every AllMaps bit. Example: old 1011b,
                        ' AllMaps 0110b, SuperMaps 0001b gives 0011b, or 0111b for a SuperDest
                        ' channel.
                        NewChanMap = NewChanMap Or SuperMaps(iMap)
                        If (SuperDest = True) Then
                          'Additional Check for Super Dest, ORs with all map only
                          NewChanMap = NewChanMap Or AllMaps(iMap)
                        End If

                        'Save
                        If (AddNewRec = True) Then
                          ' A map number with no matching row under the cursor is added, even when
                          ' the computed map is zero.
                          WorkDR = DTChanMaps.NewRow
                          WorkDR("MacNum") = MacNum
                          WorkDR("Channel") = ChanNum
                          WorkDR("MapNum") = iMap
                          Security_WriteMap(WorkDR, NewChanMap)
                          DTChanMaps.Rows.Add(WorkDR)
                          MapsAdded = True
                          WorkingRec = True
                        Else
                          ' An existing row is rewritten only if the masks changed it; either way
                          ' the cursor moves past it.
                          If (NewChanMap <> WorkChanMap) Then
                            Security_WriteMap(WorkDR, NewChanMap)
                            MapsAdded = True
                            WorkingRec = True
                          End If
                          ChanCount += 1
                        End If
                      Next iMap

                      'Now clean up extras
                      If (DRMapRows.Length > 0) AndAlso (ChanCount < DRMapRows.Length) Then
                        ' Rows left past the cursor are deleted only when their MapNum lies beyond
                        ' the last AllMaps index; other leftovers are kept.
                        For Instr = ChanCount To DRMapRows.Length - 1
                          WorkDR = DRMapRows(Instr)
                          If (CInt(WorkDR("MapNum")) > UBound(AllMaps)) Then
                            'Delete
                            WorkDR.Delete()
                            MapsAdded = True
                            WorkingRec = True
                          End If
                        Next Instr
                      End If

                      'See if we need to update the stamp on the box
                      If (WorkingRec = True AndAlso MacNum <> LastBox) Then
                        'Adjust the Secure Stamp on this box
                        DRMapRows = Nothing
                        ' Channels come grouped by MacNum, so LastBox keeps the same box from
                        ' being stamped again for its later changed channels.
                        XFilter = "MacNum='" & FixString(MacNum) & "'"
                        DRMapRows = DTBoxes.Select(XFilter)
                        LastBox = MacNum
                        If DRMapRows.Length > 0 Then
                          WorkDR = DRMapRows(0)
                          WorkDR("SecureStamp") = NewStamp
                          BoxStampSet = True
                        End If
                      End If
                    Next DRChan

                    ' MapsAdded here marks any insert, change or delete, so one update call writes
                    ' all three kinds of change.
                    If (MapsAdded = True) Then
                      'Now Update our Maps Table
                      Using DBCmdBuilder As DbCommandBuilder = GetDbCommandBuilder(DAChanMaps)
                        DAChanMaps.InsertCommand = DBCmdBuilder.GetInsertCommand
                        DAChanMaps.UpdateCommand = DBCmdBuilder.GetUpdateCommand
                        DAChanMaps.DeleteCommand = DBCmdBuilder.GetDeleteCommand
                        PerformUpdate(DAChanMaps, DTChanMaps)
                      End Using
                    End If

                    ' Boxes are saved after the maps, with only an update command because box rows
                    ' are only edited.
                    If (BoxStampSet = True) Then
                      'Now Update our BoxStamps 
                      Using DBCmdBuilder As DbCommandBuilder = GetDbCommandBuilder(DABoxes)
                        DABoxes.UpdateCommand = DBCmdBuilder.GetUpdateCommand
                        PerformUpdate(DABoxes, DTBoxes)
                      End Using
                    End If

                  End Using
                End Using

              End Using
            End Using
          End If
        End Using
      End Using
      Return RtnVal

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try

  End Function

#End Region


  ''' <summary>
  ''' Inserts or updates the SECURECHANNELS row keyed by MacNum and Channel, writing its SuperDest
  ''' and AcceptInsecure flags. Returns True once the update has run, False when any step throws.
  ''' </summary>
  Public Function SecureChannels_AddEdit(ByVal ChanRec As dbSecureChannel) As Boolean

    Dim RtnVal As Boolean = False
    Try
      RtnVal = False
      Dim WorkDR As DataRow = Nothing
      Dim ChanSel As String = "SELECT * FROM SECURECHANNELS" &
        " WHERE (MacNum='" & FixString(ChanRec.MacNum) & "') AND (Channel=" & ChanRec.Channel & ")"
      Dim IsNew As Boolean
      Using DTChannels As New DataTable("SECURECHANNELS")
        Using DA As DbDataAdapter = GetDbDataAdapter(ChanSel)
          DA.FillSchema(DTChannels, SchemaType.Source)
          DA.Fill(DTChannels)


          If (DTChannels.Rows.Count = 0) Then
            IsNew = True
            WorkDR = DTChannels.NewRow
            WorkDR("MacNum") = ChanRec.MacNum
            WorkDR("Channel") = ChanRec.Channel
          Else
            WorkDR = DTChannels.Rows(0)
          End If
          WorkDR("SuperDest") = ChanRec.SuperDest
          WorkDR("AcceptInsecure") = ChanRec.AcceptInsecure

          ' Only the command matching the row's state is built: insert for a new row, update for
          ' an existing one.
          If (IsNew = True) Then DTChannels.Rows.Add(WorkDR)
          Using DBCmdBuilder As DbCommandBuilder = GetDbCommandBuilder(DA)
            If (IsNew = True) Then
              DA.InsertCommand = DBCmdBuilder.GetInsertCommand
            Else
              DA.UpdateCommand = DBCmdBuilder.GetUpdateCommand
            End If
            PerformUpdate(DA, DTChannels)
            RtnVal = True
          End Using
        End Using
      End Using
      Return RtnVal
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return RtnVal
    End Try

  End Function

  ''' <summary>
  ''' Deletes every SECURECHANNELS row for the box, whatever the channel number. RecsRemoved is True
  ''' only when PerformCommand returns more than zero; finding no rows still returns True.
  ''' </summary>
  Public Function SecureChannels_Delete(ByVal MacNum As String, ByRef RecsRemoved As Boolean) As Boolean
    'This new methods removes channel maps at the same time

    Try
      RecsRemoved = False
      Dim Cmd As String = "DELETE FROM SECURECHANNELS WHERE (MacNum='" & FixString(MacNum) & "')"
      If (PerformCommand(Cmd) > 0) Then RecsRemoved = True
      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Fills ChanRec for one box/channel and returns True; when no row matches, ChanRec is left as
  ''' passed and False is returned.
  ''' </summary>
  Public Function SecureChannels_GetItem(ByVal MacNum As String, ByVal Channel As Integer, ByRef ChanRec As dbSecureChannel) As Boolean

    Dim RtnVal As Boolean = False
    Try
      RtnVal = False

      Dim Select1 As String = "SELECT A.*, B.BoxName, C.DialCode, C.Description " &
        "FROM (SECURECHANNELS AS A INNER JOIN SECUREBOXES AS B ON B.MacNum=A.MacNum) " &
        "LEFT OUTER JOIN CHANNELS AS C ON ((C.MacNum=A.MacNum) AND (C.Channel=A.Channel)) " &
        "WHERE (A.MacNum='" & FixString(MacNum) & "') AND (A.Channel=" & Channel & ")"
      ' The inner join drops channels whose box has no SECUREBOXES row, while the outer join to
      ' CHANNELS may yield null DialCode and Description, which become empty strings.
      Using DTChannels As DataTable = FillDataTable("SECURECHANNELS", Select1)
        If (DTChannels.Rows.Count > 0) Then
          Dim WorkDR As DataRow = DTChannels.Rows(0)
          ChanRec = New dbSecureChannel
          With ChanRec
            .MacNum = CType(WorkDR("MacNum"), String)
            .Channel = CType(WorkDR("Channel"), Integer)
            .SuperDest = CType(WorkDR("SuperDest"), Boolean)
            .AcceptInsecure = CType(WorkDR("AcceptInsecure"), Boolean)
            .BoxName = CType(WorkDR("BoxName"), String)
            If (IsDBNull(WorkDR("DialCode"))) Then
              .DialCode = ""
            Else
              .DialCode = CType(WorkDR("DialCode"), String)
            End If
            If (IsDBNull(WorkDR("Description"))) Then
              .Description = ""
            Else
              .Description = CType(WorkDR("Description"), String)
            End If
          End With
          RtnVal = True
        End If
      End Using
      Return RtnVal
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return RtnVal
    End Try

  End Function

  ''' <summary>
  ''' Builds a fresh ChanRecs list of all channels, or only super destinations when SuperOnly is
  ''' set, with the same joins and null handling as SecureChannels_GetItem.
  ''' </summary>
  Public Function SecureChannels_GetAll(ByVal SuperOnly As Boolean, ByRef ChanRecs As List(Of dbSecureChannel)) As Boolean

    Dim RtnVal As Boolean = False
    Try
      RtnVal = False
      ' The list is replaced before the query, so callers get an empty list rather than Nothing
      ' when the read fails.
      ChanRecs = New List(Of dbSecureChannel)

      Dim Cmd As String = "SELECT A.*, B.BoxName, C.DialCode, C.Description " &
        "FROM (SECURECHANNELS AS A INNER JOIN SECUREBOXES AS B ON B.MacNum=A.MacNum) " &
        "LEFT OUTER JOIN CHANNELS AS C ON ((C.MacNum=A.MacNum) AND (C.Channel=A.Channel))"
      If (SuperOnly = True) Then Cmd &= " WHERE " & BoolCond("A.SuperDest", True)
      ' Dial code sorts first, so the list groups by dial code, then box and channel.
      Cmd &= " ORDER BY C.DialCode, A.MacNum, A.Channel"
      Using DTChannels As DataTable = FillDataTable("SECURECHANNELS", Cmd)
        For Each WorkDR As DataRow In DTChannels.Rows
          Dim XChanRec As New dbSecureChannel
          With XChanRec
            .MacNum = CType(WorkDR("MacNum"), String)
            .Channel = CType(WorkDR("Channel"), Integer)
            .SuperDest = CType(WorkDR("SuperDest"), Boolean)
            .AcceptInsecure = CType(WorkDR("AcceptInsecure"), Boolean)
            .BoxName = CType(WorkDR("BoxName"), String)
            If (IsDBNull(WorkDR("DialCode"))) Then
              .DialCode = ""
            Else
              .DialCode = CType(WorkDR("DialCode"), String)
            End If
            If (IsDBNull(WorkDR("Description"))) Then
              .Description = ""
            Else
              .Description = CType(WorkDR("Description"), String)
            End If
          End With
          ChanRecs.Add(XChanRec)
        Next WorkDR
        RtnVal = True
      End Using

      Return RtnVal
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return RtnVal
    End Try

  End Function


  ''' <summary>
  ''' Collects the distinct MacNum of every box that has at least one channel. The set is replaced
  ''' before the query, so on failure it may be empty or partly filled and False is returned.
  ''' </summary>
  Public Function SecureChannels_GetMacs(ByRef BoxMacs As HashSet(Of String)) As Boolean
    'Fills in a list of BoxNames in synchronizing stage for backend recovery

    Try
      Const Select1 As String = "SELECT DISTINCT MacNum FROM SECURECHANNELS ORDER BY MacNum"
      Dim WorkStr As String
      BoxMacs = New HashSet(Of String)
      Using DTChannels As DataTable = FillDataTable("SECURECHANNELS", Select1)
        For Each WorkRow As DataRow In DTChannels.Rows
          WorkStr = CType(WorkRow("MacNum"), String)
          BoxMacs.Add(WorkStr)
        Next WorkRow
      End Using
      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try

  End Function


End Class
