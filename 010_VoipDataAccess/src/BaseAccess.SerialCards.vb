' Reads and writes the per-box serial card records (SERIALCARDS) and per-port serial settings
' (SERIALPROPS), keyed by a box's MacNum. Reads run a query through FillDataTable and copy each
' row into DataItems records. Writes load the matching rows with a data adapter whose schema comes
' from FillSchema, change the rows in memory, and then use a command builder and PerformUpdate to
' send the changes back. Every public method returns a Boolean: exceptions are traced and turned
' into False rather than thrown, and ByRef outputs are reset at the start of each call.
Imports VoipDeviceInfo.VCSDevice.VCSDeviceInfo
Imports VoipDeviceInfo

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "DEVINFO"

#End Region

#Region "SERIALCARDS Methods"

    ''' <summary>
    ''' Loads every card row for one box into a dictionary keyed by CardNum, so callers can look a
    ''' card up directly by its slot number. The query filters on the escaped MacNum and sorts rows
    ''' by CardNum. Returns True even when the box has no rows, giving an empty dictionary. If two
    ''' rows share a CardNum, Dictionary.Add throws; the Catch returns False and the Finally block
    ''' empties the dictionary, so callers never see a partial result.
    ''' </summary>
    Public Function SerialCards_GetAllForBox(
        ByVal MacNum As String,
        ByRef CardRecs As Dictionary(Of Integer, DataItems.dbSerialCard)) _
                                             As Boolean

        Dim OK As Boolean = True

        Dim strQuery As String
        Dim DataRow As System.Data.DataRow
        Dim cardRec As DataItems.dbSerialCard
        Dim CardNum As Integer

        Try
            ' The dictionary is created before anything that can fail, so the Finally block's
            ' Clear always has an object to work on.
            CardRecs = New Dictionary(Of Integer, DataItems.dbSerialCard)

            'build SQL query string
            strQuery = "SELECT * FROM SERIALCARDS WHERE " &
                       "(MacNum='" & DataSupport.FixString(MacNum) & "') " &
                       "ORDER BY CardNum"

            Using tblCards As DataTable = FillDataTable("SERIALCARDS", strQuery)

                For Each DataRow In tblCards.Rows
                    cardRec = New DataItems.dbSerialCard
                    CardNum = CInt(DataRow("CardNum"))

                    cardRec.MacNum = CStr(DataRow("MacNum"))
                    cardRec.CardNum = CardNum
                    cardRec.CardType = CInt(DataRow("CardType"))
                    cardRec.DetectedType = CInt(DataRow("DetectedType"))

                    ' Add, not the indexer, so a duplicate CardNum raises an error instead of
                    ' silently replacing the earlier row.
                    CardRecs.Add(CardNum, cardRec)

                Next

            End Using

            Return OK

        Catch ex As Exception
            OK = False
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' Runs after the Return in the Catch block; OK is True on every successful path, so a
            ' good result is never cleared.
            If Not OK Then CardRecs.Clear()

        End Try

    End Function

    ''' <summary>
    ''' List overload of the dictionary version: it runs the same query and copies the same fields.
    ''' The records stay in CardNum order and duplicate card numbers are kept, not rejected.
    ''' </summary>
    Public Function SerialCards_GetAllForBox(
        ByVal MacNum As String,
        ByRef CardRecs As List(Of DataItems.dbSerialCard)) As Boolean

        Dim OK As Boolean = True

        Dim strQuery As String
        Dim DataRow As System.Data.DataRow
        Dim cardRec As DataItems.dbSerialCard

        Try
            CardRecs = New List(Of DataItems.dbSerialCard)

            'build SQL query string
            strQuery = "SELECT * FROM SERIALCARDS WHERE " &
                       "(MacNum='" & DataSupport.FixString(MacNum) & "') " &
                       "ORDER BY CardNum"

            Using tblCards As DataTable = FillDataTable("SERIALCARDS", strQuery)

                For Each DataRow In tblCards.Rows
                    cardRec = New DataItems.dbSerialCard

                    cardRec.MacNum = CStr(DataRow("MacNum"))
                    cardRec.CardNum = CInt(DataRow("CardNum"))
                    cardRec.CardType = CInt(DataRow("CardType"))
                    cardRec.DetectedType = CInt(DataRow("DetectedType"))

                    CardRecs.Add(cardRec)

                Next

            End Using

            Return OK

        Catch ex As Exception
            OK = False
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' On failure the caller gets an empty list rather than the rows read before the error.
            If Not OK Then CardRecs.Clear()

        End Try

    End Function

    ''' <summary>
    ''' Builds the configured card layout for a box. DEVINFO.InitCardList produces a starting list
    ''' sized from DevType and the box's channel count, and the stored rows then override individual
    ''' slots by index. Example: the starting list has 4 entries, and the rows are (card 1, type 7),
    ''' (card 2, type 0) and (card 5, type 2). Only index 1 becomes 7: type 0 is skipped, and card 5
    ''' is outside 0..3, so it is ignored.
    ''' </summary>
    Public Function SerialCards_GetConfig(
                                ByVal MacNum As String,
                                ByVal DevType As Integer,
                                ByRef CardList As List(Of Integer)) As Boolean

        Dim OK As Boolean = True

        Dim strQuery As String
        Dim CardNum As Integer
        Dim CardType As Integer
        Dim NumChans As Integer

        Try
            ' The channel count must be known before InitCardList so the starting list has the
            ' right length for this box.
            NumChans = Boxes_GetNumChannels(MacNum)

            If Not DEVINFO.InitCardList(DevType, NumChans, CardList) Then Return False

            ' A Nothing or empty list after initialization is treated as failure, because no slot
            ' could take a stored type.
            If Not CardList Is Nothing Then
                If CardList.Count = 0 Then Return False
            Else
                Return False
            End If

            'build SQL query string
            strQuery = "SELECT * FROM SERIALCARDS WHERE " &
                       "(MacNum='" & DataSupport.FixString(MacNum) & "') " &
                       "ORDER BY CardNum"

            Using tblCards As DataTable = FillDataTable("SERIALCARDS", strQuery)

                For Each DataRow As DataRow In tblCards.Rows
                    CardNum = CInt(DataRow("CardNum"))
                    CardType = CInt(DataRow("CardType"))

                    ' A CardType of 0 leaves the initialized slot value in place instead of
                    ' overwriting it with zero.
                    If CardType <> 0 Then
                        ' The range check keeps stored rows for cards beyond the initialized list
                        ' from raising an index error.
                        If CardNum >= 0 And (CardNum < CardList.Count) Then
                            CardList(CardNum) = CardType
                        End If
                    End If

                Next 'For Each DataRow

            End Using

            Return OK

        Catch ex As Exception
            OK = False
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Reports whether at least one loaded, verified box has a serial card whose configured type
    ''' matches its detected type, where that detected type is one of the known card types. Returns
    ''' False when no box qualifies, when either SQL condition comes back blank, or when any error
    ''' occurs, since errors are only traced.
    ''' </summary>
    Public Function SerialCards_KnownCardsDetected() As Boolean

        Dim IsKnown As Boolean = False

        Dim strQuery As String
        Dim CommonCond As String
        Dim CardCond As String
        Dim CardArray As Array
        ' Typed as the enum so the For Each over Enum.GetValues can compare each value against the
        ' CardTypes members in the Select Case.
        Dim CardType As VoipDeviceInfo.VCSDevice.VCSDeviceInfo.CardTypes
        Dim CardList As List(Of Integer)

        Try
            'initialize SERIAL CARDS condition
            CardCond = String.Empty

            'build CommonCondition to use in both queries
            CommonCond = DevConds_Build(
                New DevConditionParams("B", DeviceEnums.DevConditionTypes.HasSerialCards))

            'get known card types, skipping over net card types
            CardList = New List(Of Integer)
            CardArray = [Enum].GetValues(GetType(VoipDeviceInfo.VCSDevice.VCSDeviceInfo.CardTypes))
            If CardArray.Length > 0 Then

                ' CardTypes.None and CardTypes.Unknown are excluded, so only the remaining card types count
                ' as known.
                For Each CardType In CardArray
                    Select Case CardType
                        Case VoipDeviceInfo.VCSDevice.VCSDeviceInfo.CardTypes.None,
                             VoipDeviceInfo.VCSDevice.VCSDeviceInfo.CardTypes.Unknown
                            'no action for this card type
                        Case Else
                            CardList.Add(CardType)
                    End Select 'Select Case CardType
                Next 'CardType

                ' Build_FieldMatchCond turns the collected enum values into a condition on
                ' S.DetectedType; it is built only when at least one known type exists.
                If CardList.Count > 0 Then CardCond = Build_FieldMatchCond("S.DetectedType", CardList)

            End If

            ' Both conditions are spliced into the SQL text with AND, so a blank condition would
            ' leave the query malformed; the query is skipped in that case and the result stays
            ' False.
            If (Not String.IsNullOrWhiteSpace(CommonCond)) And
               (Not String.IsNullOrWhiteSpace(CardCond)) Then

                'build SQL query string
                strQuery = "SELECT COUNT(*) FROM BOXES AS B WHERE " &
                           "(B.ScanState=" & CInt(DeviceEnums.ScanStates.StateLoaded) & ") AND " &
                           DataSupport.BoolCond("B.WasVerified", True) & " AND " &
                           "(B.MacNum NOT LIKE 'FF-FF-FF%') AND " &
                           CommonCond & " AND " &
                           "(EXISTS (SELECT S.MacNum FROM SERIALCARDS AS S " &
                           "WHERE (S.MacNum=B.MacNum) AND (S.CardType=S.DetectedType) AND " & CardCond & "))"

                ' Only whether the count is positive matters; the count itself is not returned.
                If (ExecuteIntQuery(strQuery) > 0) Then IsKnown = True

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try

        Return IsKnown

    End Function

    ''' <summary>
    ''' sets card types: uses passed list of card types for all cards (card 0 thru end of list)
    ''' </summary>
    Public Function SerialCards_SetTypes(
        ByVal MacNum As String,
        ByVal CardList As List(Of Integer),
        ByVal ForDetected As Boolean) As Boolean
        ' Writes one card type per list index, from card 0 up to the last index, into either the
        ' configured column (CardType) or the detected column (DetectedType), chosen by
        ' ForDetected. Cards whose number is past the end of the list are not touched. Example
        ' with ForDetected False and the list {3, 0, 5}: if card 0 already has CardType 3 it stays
        ' as is, card 1 is set to 0, and card 2 gets a new row with CardType 5 and DetectedType
        ' None. A Nothing or empty list returns True without touching the database.
        Dim OK As Boolean = True

        Dim strQuery As String
        Dim DataRow As System.Data.DataRow
        Dim CardNum As Integer
        Dim CardType As Integer

        Dim LastCard As Integer
        ' Two-element key array (indexes 0 and 1) for Rows.Find. Its order, MacNum then CardNum,
        ' must match the order of the primary key columns that FillSchema reads from the table.
        Dim KeyFields(1) As Object
        Dim Changed As Boolean = False

        Try
            If Not CardList Is Nothing Then
                LastCard = CardList.Count
                If LastCard > 0 Then

                    'build SQL query string
                    strQuery = "SELECT * FROM SERIALCARDS WHERE " &
                               "(MacNum='" & DataSupport.FixString(MacNum) & "') " &
                               "ORDER BY CardNum"

                    Using tblCards As New DataTable("SERIALCARDS")
                        Using dbAdapt As Common.DbDataAdapter = GetDbDataAdapter(strQuery)
                            'get table schema information
                            dbAdapt.FillSchema(tblCards, SchemaType.Source)

                            'fill table with records from table
                            dbAdapt.Fill(tblCards)

                            'add changed records
                            For CardNum = 0 To LastCard - 1
                                CardType = CardList(CardNum)

                                KeyFields(0) = MacNum
                                KeyFields(1) = CardNum

                                DataRow = tblCards.Rows.Find(KeyFields)
                                ' No row for this card yet, so a new row is created with both key
                                ' columns set.
                                If DataRow Is Nothing Then
                                    DataRow = tblCards.NewRow
                                    DataRow("MacNum") = MacNum
                                    DataRow("CardNum") = CardNum
                                    ' A new row records only the side being set; the other type
                                    ' starts as CardTypes.None.
                                    If ForDetected Then
                                        'user is setting detected card types
                                        DataRow("CardType") = VoipDeviceInfo.VCSDevice.VCSDeviceInfo.CardTypes.None
                                        DataRow("DetectedType") = CardType
                                    Else
                                        'user is setting configured card types
                                        DataRow("CardType") = CardType
                                        DataRow("DetectedType") = VoipDeviceInfo.VCSDevice.VCSDeviceInfo.CardTypes.None
                                    End If
                                    tblCards.Rows.Add(DataRow)
                                    Changed = True
                                Else
                                    If ForDetected Then
                                        'user is setting detected card types
                                        If DataRow("DetectedType") <> CardType Then
                                            DataRow("DetectedType") = CardType
                                            Changed = True
                                        End If
                                    Else
                                        'user is setting configured card types
                                        If (DataRow("CardType") <> CardType) Then
                                            DataRow("CardType") = CardType
                                            Changed = True
                                        End If
                                    End If
                                End If

                            Next 'CardNum

                            ' The update runs only when at least one row was added or changed, so
                            ' an identical list costs no write.
                            If Changed Then
                                ' The command builder creates the INSERT and UPDATE statements
                                ' from the adapter's SELECT, which covers both new and edited rows
                                ' in a single PerformUpdate call.
                                Using commandBuilder As Common.DbCommandBuilder = GetDbCommandBuilder(dbAdapt)
                                    dbAdapt.InsertCommand = commandBuilder.GetInsertCommand
                                    dbAdapt.UpdateCommand = commandBuilder.GetUpdateCommand
                                    PerformUpdate(dbAdapt, tblCards)
                                End Using
                            End If

                        End Using
                    End Using 'tblCards

                End If

            End If

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

#End Region

#Region "SERIALPROPS Methods"

    ''' <summary>
    ''' Inserts a batch of serial port property records. All the rows are built in memory and
    ''' written with one PerformUpdate call. Existing rows are neither checked nor updated. A
    ''' Nothing or empty list returns True without touching the database.
    ''' </summary>
    Public Function SerialProps_Add(ByVal Recs As List(Of DataItems.dbSerialProps)) As Boolean

        Dim OK As Boolean = True

        Dim strQuery As String
        Dim PropsRec As DataItems.dbSerialProps
        Dim DataRow As DataRow

        Try
            If Not Recs Is Nothing Then
                If Recs.Count > 0 Then

                    'build SQL query string
                    strQuery = "SELECT * FROM SERIALPROPS WHERE 1=2"

                    Using tblProps As New DataTable("SERIALPROPS")

                        Using dbAdapt As Common.DbDataAdapter = GetDbDataAdapter(strQuery)
                            'get table schema information
                            dbAdapt.FillSchema(tblProps, SchemaType.Source)

                            'fill table with records from table
                            dbAdapt.Fill(tblProps)

                            For Each PropsRec In Recs

                                DataRow = tblProps.NewRow

                                DataRow("MacNum") = PropsRec.MacNum
                                DataRow("PortNum") = PropsRec.PortNum
                                DataRow("BaudRate") = PropsRec.BaudRate
                                DataRow("StopBits") = PropsRec.StopBits
                                DataRow("Parity") = PropsRec.Parity
                                DataRow("DataBits") = PropsRec.DataBits
                                DataRow("FlowControl") = PropsRec.FlowControl
                                DataRow("TcpCtrlPort") = PropsRec.TcpCtrlPort
                                DataRow("TcpDataPort") = PropsRec.TcpDataPort
                                DataRow("MaxConnections") = PropsRec.MaxConnections
                                DataRow("ConnectionTimeout") = PropsRec.ConnectionTimeout
                                tblProps.Rows.Add(DataRow)

                            Next

                            ' Only an INSERT command is set up, since every row in the table is
                            ' new.
                            Using commandBuilder As Common.DbCommandBuilder = GetDbCommandBuilder(dbAdapt)
                                dbAdapt.InsertCommand = commandBuilder.GetInsertCommand
                                PerformUpdate(dbAdapt, tblProps)
                            End Using

                        End Using

                    End Using

                End If
            End If

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates the properties for one port, found by MacNum and PortNum. An empty or
    ''' Nothing MacNum returns False without any query. If a row exists, every setting column in it
    ''' is overwritten; if not, a new row is created with the record's key values. In both cases the
    ''' nine setting columns are copied from PropsRec.
    ''' </summary>
    Public Function SerialProps_AddEdit(ByVal PropsRec As DataItems.dbSerialProps) As Boolean
        Dim OK As Boolean = True

        Dim strQuery As String
        Dim DataRow As System.Data.DataRow
        Dim Adding As Boolean

        Try
            OK = True

            If Len(PropsRec.MacNum) = 0 Then
                OK = False
            Else

                'build SQL query string
                strQuery = "SELECT * FROM SERIALPROPS WHERE " &
                           "(MacNum='" & DataSupport.FixString(PropsRec.MacNum) & "') AND " &
                           "(PortNum=" & CStr(PropsRec.PortNum) & ")"

                Using tblProps As New DataTable("SERIALPROPS")
                    Using dbAdapt As Common.DbDataAdapter = GetDbDataAdapter(strQuery)
                        'get table schema information
                        dbAdapt.FillSchema(tblProps, SchemaType.Source)

                        'fill table with records from table
                        dbAdapt.Fill(tblProps)

                        ' If the lookup finds no row, the method is adding; otherwise the first
                        ' returned row is edited in place.
                        If tblProps.Rows.Count = 0 Then
                            Adding = True
                            DataRow = tblProps.NewRow
                            DataRow("MacNum") = PropsRec.MacNum
                            DataRow("PortNum") = PropsRec.PortNum
                        Else
                            Adding = False
                            DataRow = tblProps.Rows(0)
                        End If

                        DataRow("BaudRate") = PropsRec.BaudRate
                        DataRow("StopBits") = PropsRec.StopBits
                        DataRow("Parity") = PropsRec.Parity
                        DataRow("DataBits") = PropsRec.DataBits
                        DataRow("FlowControl") = PropsRec.FlowControl
                        DataRow("TcpCtrlPort") = PropsRec.TcpCtrlPort
                        DataRow("TcpDataPort") = PropsRec.TcpDataPort
                        DataRow("MaxConnections") = PropsRec.MaxConnections
                        DataRow("ConnectionTimeout") = PropsRec.ConnectionTimeout

                        Using commandBuilder As Common.DbCommandBuilder = GetDbCommandBuilder(dbAdapt)
                            If Adding Then
                                ' The new row is added to the table only after its fields are
                                ' filled, and just before the update, so the adapter sees it as an
                                ' insert.
                                tblProps.Rows.Add(DataRow)
                                dbAdapt.InsertCommand = commandBuilder.GetInsertCommand
                            Else
                                ' For an existing row, only the UPDATE command is needed, because
                                ' the row is already in the table and marked modified.
                                dbAdapt.UpdateCommand = commandBuilder.GetUpdateCommand
                            End If
                            PerformUpdate(dbAdapt, tblProps)
                        End Using

                    End Using
                End Using 'tblProps

            End If

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Copies selected serial settings from PropsRec onto an existing destination port
    ''' (DestItem.MacNum and DestItem.ItemNum). Only the settings named in CopyItems are copied, and
    ''' only values that differ are written. RecsChanged reports whether the row was updated.
    ''' AnySkipped reports that TCP ports were left alone because a requested port was already in
    ''' use. Returns False for Nothing or empty inputs, when the destination row is missing, or when
    ''' remapping the control ports fails.
    ''' </summary>
    Public Function SerialProps_Copy(ByVal PropsRec As DataItems.dbSerialProps,
                                     ByVal DestItem As DataSupport.CopyDestItem,
                                     ByVal CopyItems As HashSet(Of DeviceEnums.ItemsToCopy),
                                     ByRef RecsChanged As Boolean,
                                     ByRef AnySkipped As Boolean) As Boolean

        Dim OK As Boolean = True

        Dim strQuery As String
        Dim DataRow As System.Data.DataRow
        Dim DestMacNum As String
        Dim DestPort As Integer
        Dim ChangeDataPorts As Boolean
        Dim curCtrlPort As Integer
        Dim curDataPort As Integer
        Dim MapTcp As Boolean

        Try
            ' The ByRef flags are reset first so a caller never sees values left over from an
            ' earlier call.
            RecsChanged = False
            AnySkipped = False
            ChangeDataPorts = False

            'get passed destination parameters
            DestMacNum = DestItem.MacNum
            DestPort = DestItem.ItemNum

            'verify passed params
            If PropsRec Is Nothing Then
                OK = False

            ElseIf CopyItems Is Nothing Then
                OK = False

            ElseIf CopyItems.Count = 0 Then
                OK = False

            End If

            If OK Then
                'build SQL query string
                strQuery = "SELECT * FROM SERIALPROPS WHERE " &
                           "(MacNum='" & DataSupport.FixString(DestMacNum) & "') AND " &
                           "(PortNum=" & CStr(DestPort) & ")"

                Using tblProps As New DataTable("SERIALPROPS")
                    Using dbAdapt As Common.DbDataAdapter = GetDbDataAdapter(strQuery)
                        'get table schema information
                        dbAdapt.FillSchema(tblProps, SchemaType.Source)

                        'fill table with records from table
                        dbAdapt.Fill(tblProps)

                        ' The destination row must already exist; the copy never creates one.
                        If tblProps.Rows.Count = 0 Then
                            OK = False
                        Else
                            DataRow = tblProps.Rows(0)

                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.SerialBaudRate) = True Then
                                ' Each group follows the same pattern: compare the stored value
                                ' with the source value and write it only when they differ, so
                                ' RecsChanged stays False when nothing differs.
                                If DataRow("BaudRate") <> PropsRec.BaudRate Then
                                    DataRow("BaudRate") = PropsRec.BaudRate
                                    RecsChanged = True
                                End If
                            End If

                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.SerialStopBits) = True Then
                                If DataRow("StopBits") <> PropsRec.StopBits Then
                                    DataRow("StopBits") = PropsRec.StopBits
                                    RecsChanged = True
                                End If
                            End If

                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.SerialParity) = True Then
                                If DataRow("Parity") <> PropsRec.Parity Then
                                    DataRow("Parity") = PropsRec.Parity
                                    RecsChanged = True
                                End If
                            End If

                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.SerialDataBits) = True Then
                                If DataRow("DataBits") <> PropsRec.DataBits Then
                                    DataRow("DataBits") = PropsRec.DataBits
                                    RecsChanged = True
                                End If
                            End If

                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.SerialFlowCtrl) = True Then
                                If DataRow("FlowControl") <> PropsRec.FlowControl Then
                                    DataRow("FlowControl") = PropsRec.FlowControl
                                    RecsChanged = True
                                End If
                            End If

                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.SerialMaxConnect) = True Then
                                If DataRow("MaxConnections") <> PropsRec.MaxConnections Then
                                    DataRow("MaxConnections") = PropsRec.MaxConnections
                                    RecsChanged = True
                                End If
                            End If

                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.SerialConnectTimeout) = True Then
                                If DataRow("ConnectionTimeout") <> PropsRec.ConnectionTimeout Then
                                    DataRow("ConnectionTimeout") = PropsRec.ConnectionTimeout
                                    RecsChanged = True
                                End If
                            End If

                            'don't attempt to change data ports if the source and 
                            'destination items are different, bypass this check if 
                            'we are updating just one item!
                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.SerialTcpPorts) = True Then
                                ' TCP ports are copied only when the destination port number
                                ' equals the source port number; copying onto any other port
                                ' leaves its TCP ports unchanged.
                                If (DestPort = PropsRec.PortNum) Then
                                    curCtrlPort = CInt(DataRow("TcpCtrlPort"))
                                    curDataPort = CInt(DataRow("TcpDataPort"))

                                    'only want to do this one time, if something changes
                                    If (curCtrlPort <> PropsRec.TcpCtrlPort) Or (curDataPort <> PropsRec.TcpDataPort) Then
                                        ' Both requested ports are checked with
                                        ' SerialProps_DataPortInUse for the destination box and
                                        ' port. If either check is positive, neither port is
                                        ' changed, and the skip is reported through AnySkipped.
                                        If SerialProps_DataPortInUse(DestMacNum, DestPort, PropsRec.TcpCtrlPort) Then
                                            ChangeDataPorts = True
                                        ElseIf SerialProps_DataPortInUse(DestMacNum, DestPort, PropsRec.TcpDataPort) Then
                                            ChangeDataPorts = True
                                        End If
                                        If ChangeDataPorts Then
                                            AnySkipped = True
                                        Else
                                            If (curCtrlPort <> PropsRec.TcpCtrlPort) Then
                                                DataRow("TcpCtrlPort") = PropsRec.TcpCtrlPort
                                                RecsChanged = True
                                                ' MapTcp records that a TCP port changed; it
                                                ' defaults to False, so SerialProps_SetTcpCtrlPorts
                                                ' runs only after an actual port change.
                                                MapTcp = True
                                            End If
                                            If (curDataPort <> PropsRec.TcpDataPort) Then
                                                DataRow("TcpDataPort") = PropsRec.TcpDataPort
                                                RecsChanged = True
                                                MapTcp = True
                                            End If
                                        End If
                                    End If 'If (curCtrlPort <> PropsRec.TcpCtrlPort) Or (curDataPort <> PropsRec.TcpDataPort)
                                End If 'If (DestPort = PortNum)
                            End If 'If CopyItems.Contains(DeviceEnums.ItemsToCopy.HTC_DataPorts) = True

                            ' The row is saved before the control-port remap, so
                            ' SerialProps_SetTcpCtrlPorts works after the new values are already
                            ' stored.
                            If RecsChanged = True Then
                                Using commandBuilder As Common.DbCommandBuilder = GetDbCommandBuilder(dbAdapt)
                                    dbAdapt.UpdateCommand = commandBuilder.GetUpdateCommand
                                    PerformUpdate(dbAdapt, tblProps)
                                End Using
                            End If 'If RecsChanged = True

                            If MapTcp Then
                                ' A remap failure makes the method return False even though the
                                ' row update was already written.
                                If SerialProps_SetTcpCtrlPorts(DestMacNum, PropsRec.TcpCtrlPort) = False Then
                                    OK = False
                                End If
                            End If


                        End If 'If tblProps.Rows.Count = 0

                    End Using
                End Using 'tblProps

            End If 'If OK = true

            Return OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Removes port property rows whose port number is at or above NumPorts; ports are numbered
    ''' from 0. Example: with NumPorts 4, ports 0 to 3 are kept and port 4 and higher are deleted.
    ''' RecsChanged is set from the count returned by PerformCommand, so deleting nothing still
    ''' returns True but leaves RecsChanged False.
    ''' </summary>
    Public Function SerialProps_DeleteExtra(
        ByVal MacNum As String,
        ByVal NumPorts As Integer,
        ByRef RecsChanged As Boolean) As Boolean

        Dim strQuery As String
        Dim NumDeleted As Integer

        Try
            RecsChanged = False

            'delete SERIALPROPS records greater than port count
            strQuery = "DELETE FROM SERIALPROPS WHERE " &
                       "(MacNum='" & DataSupport.FixString(MacNum) & "') AND " &
                       "(PortNum >= " & CStr(NumPorts) & ")"

            NumDeleted = PerformCommand(strQuery)
            If NumDeleted > 0 Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Lists the distinct control ports used by one box, in ascending order, so ports shared by
    ''' several serial ports appear once. On an error the method returns False, and Ports keeps only
    ''' the values added before the failure.
    ''' </summary>
    Public Function SerialProps_GetTcpCtrlPorts(ByVal MacNum As String,
                                                ByRef Ports As List(Of Integer)) As Boolean

        Dim OK As Boolean = True

        Dim strQuery As String
        Dim DataRow As DataRow
        Dim TcpCtrlPort As Integer

        Try
            Ports = New List(Of Integer)

            strQuery = "SELECT DISTINCT TcpCtrlPort FROM SERIALPROPS WHERE " &
                       "(MacNum='" & DataSupport.FixString(MacNum) & "') " &
                       "ORDER BY TcpCtrlPort"

            Using tblProps As DataTable = FillDataTable("SERIALPROPS", strQuery)

                For Each DataRow In tblProps.Rows
                    TcpCtrlPort = CInt(DataRow("TcpCtrlPort"))
                    Ports.Add(TcpCtrlPort)
                Next

            End Using

        Catch ex As Exception
            OK = False
            Trace.WriteLine(ex.ToString)

        End Try

        Return OK

    End Function

    ''' <summary>
    ''' Reads serial port properties for one box, ordered by PortNum, or for every box when MacNum
    ''' is empty, ordered by MacNum and then PortNum. Each row is converted field by field into a
    ''' dbSerialProps record.
    ''' </summary>
    Public Function SerialProps_GetAll(
                          ByVal MacNum As String,
                          ByRef Recs As List(Of DataItems.dbSerialProps)) As Boolean

        Dim OK As Boolean = True

        Dim strQuery As String
        Dim PropsRec As DataItems.dbSerialProps
        Dim DataRow As DataRow

        Try
            Recs = New List(Of DataItems.dbSerialProps)

            strQuery = "SELECT * FROM SERIALPROPS "
            ' MacNum.Length requires a non-Nothing string; a Nothing value raises an error, which
            ' the Catch turns into a False result.
            If MacNum.Length > 0 Then
                strQuery &= "WHERE MacNum='" & DataSupport.FixString(MacNum) & "' ORDER BY PortNum"
            Else
                strQuery &= "ORDER BY MacNum, PortNum"
            End If

            Using tblProps As DataTable = FillDataTable("SERIALPROPS", strQuery)

                For Each DataRow In tblProps.Rows
                    PropsRec = New DataItems.dbSerialProps

                    PropsRec.MacNum = CStr(DataRow("MacNum"))
                    PropsRec.PortNum = CInt(DataRow("PortNum"))
                    PropsRec.BaudRate = CInt(DataRow("BaudRate"))
                    PropsRec.StopBits = CInt(DataRow("StopBits"))
                    PropsRec.Parity = CInt(DataRow("Parity"))
                    PropsRec.DataBits = CInt(DataRow("DataBits"))
                    PropsRec.FlowControl = CInt(DataRow("FlowControl"))
                    PropsRec.TcpCtrlPort = CInt(DataRow("TcpCtrlPort"))
                    PropsRec.TcpDataPort = CInt(DataRow("TcpDataPort"))
                    PropsRec.MaxConnections = CInt(DataRow("MaxConnections"))
                    PropsRec.ConnectionTimeout = CInt(DataRow("ConnectionTimeout"))

                    Recs.Add(PropsRec)

                Next

            End Using

            Return OK

        Catch ex As Exception
            OK = False
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' Recs is checked before Clear because it is Nothing if the failure happened before
            ' the new list was created.
            If Not OK Then
                If Not Recs Is Nothing Then Recs.Clear()
            End If

        End Try

    End Function

#End Region

End Class
