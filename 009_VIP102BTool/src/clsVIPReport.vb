' Prints a set of tabular reports about devices, channels and audio groups as one print job. Each
' report is laid out as a grid that can span several pages down and across. The outer class queues
' report kinds. On each page, OnPrintPage hands the page's Graphics and margins to the nested
' table printer, builds the next report's DataTable through the matching setup function when no
' table is loaded, and prints as much of it as fits. The table printer keeps its row and column
' cursor between pages, so a report resumes where the previous page stopped, and its Initialized
' flag tells OnPrintPage whether to resume or to set up a new report. A running header with a
' description, the job's start time and a page number is drawn on each page where table output was
' printed.
Imports System.Drawing.Printing
Imports System.Text
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' Derives from PrintDocument, so the print framework calls OnBeginPrint once per job and
''' OnPrintPage once per page. Callers fill the report list with AddReportType before printing, and
''' the list order is the print order.
''' </summary>
Friend Class clsVIPReport
    Inherits PrintDocument

    ''' <summary>
    ''' Offset in inches of the page header box from the page's top-left corner. It is also used in
    ''' the check that pushes the table's top margin below the header.
    ''' </summary>
    Private Const PAGE_HEAD_PAD As Single = 0.05!
    ''' <summary>
    ''' Position in m_Reports of the report being printed. It carries over from page to page and
    ''' moves on when a report finishes, fails or has nothing to print.
    ''' </summary>
    Private m_Index As Integer = 0
    ''' <summary>
    ''' Number printed on the next page header. It goes up only on pages where table output was
    ''' drawn.
    ''' </summary>
    Private m_PageNum As Integer = 1
    ''' <summary>
    ''' Fixed once per job in OnBeginPrint, so all pages of a job show the same time.
    ''' </summary>
    Private m_DateStamp As String = ""
    Private m_PageHeaderDesc As String = ""
    ''' <summary>
    ''' Zero means not yet measured. OnBeginPrint clears it, and the first page measures the header
    ''' once for the whole job.
    ''' </summary>
    Private m_PageHeaderHeight As Single = 0.0!
    Private m_PageHeaderFont As Font = Nothing
    ''' <summary>
    ''' When True, the hardware report leaves out boxes whose scan state is StateBadPasswd.
    ''' </summary>
    Private m_HideBadPasswd As Boolean = False

    ''' <summary>
    ''' Shared by all reports of the job; it holds the loaded table and the cursor of rows and
    ''' columns still to print.
    ''' </summary>
    Private m_TablePrinter As clsTablePrinter
    ''' <summary>
    ''' Queued report kinds in print order, without duplicates.
    ''' </summary>
    Private m_Reports As List(Of ReportTypes) = Nothing

    Public Sub New()
        MyBase.New()
        Try
            m_Index = 0
            m_Reports = New List(Of ReportTypes)
            m_TablePrinter = New clsTablePrinter()
            ' The header font is fixed at 8 point, and its measured height sets
            ' m_PageHeaderHeight.
            m_PageHeaderFont = New Font("Arial", 8, FontStyle.Regular, GraphicsUnit.Point)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Read by SetupHardwareReport while it builds the table, so a change affects reports set up
    ''' after it.
    ''' </summary>
    Public Property HideBadPasswd() As Boolean
        Get
            Return m_HideBadPasswd
        End Get
        Set(Value As Boolean)
            m_HideBadPasswd = Value
        End Set
    End Property

    ''' <summary>
    ''' Shown before the time stamp in the page header; when empty, only the stamp and page number
    ''' appear.
    ''' </summary>
    Public Property PageHeaderDesc() As String
        Get
            Return m_PageHeaderDesc
        End Get
        Set(Value As String)
            m_PageHeaderDesc = Value
        End Set
    End Property

    ''' <summary>
    ''' Queues a report kind. Adding one already in the list leaves the list and its order unchanged
    ''' and still returns True.
    ''' </summary>
    Public Function AddReportType(TypeToPrint As ReportTypes) As Boolean
        Dim result As Boolean
        Try
            If m_Reports Is Nothing Then m_Reports = New List(Of ReportTypes)
            If Not m_Reports.Contains(TypeToPrint) Then
                m_Reports.Add(TypeToPrint)
            End If
            result = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Empties the queue and rewinds m_Index, so a later job starts at the first report. The table
    ''' printer is left as it is until OnBeginPrint resets it.
    ''' </summary>
    Public Function ClearReportTypes() As Boolean
        Dim result As Boolean
        Try
            m_Index = 0
            If m_Reports IsNot Nothing Then m_Reports.Clear()
            result = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns the queue length, or 0 when the list was never created.
    ''' </summary>
    Public Function GetNumReports() As Integer
        Dim num As Integer = 0, result As Integer = 0
        Try
            If m_Reports IsNot Nothing Then num = m_Reports.Count
            result = num
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            result = num
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Runs once per job before the first page. It rewinds the report index and page number, forces
    ''' the header to be measured again and takes the time stamp. It also unloads any table left
    ''' from an earlier job, so the first page sets up its report afresh.
    ''' </summary>
    Protected Overrides Sub OnBeginPrint(e As PrintEventArgs)
        Try
            m_Index = 0
            m_PageNum = 1
            m_PageHeaderHeight = 0.0!
            ' The escaped slashes and colons keep these characters literal instead of using the
            ' culture's date and time separators.
            m_DateStamp = String.Format("{0:M\/d\/yyyy h\:mm\:ss tt}", Now)
            m_TablePrinter.InitTableSettings()
            MyBase.OnBeginPrint(e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' Note:         To convert hundredths of an inch to inches, divide the value 
    ' by 100. Be sure to cast the values to a floating-point number to avoid 
    ' losing fractions. For example: MsgBox(e.MarginBounds.Right / 100) 
    ' instead of MsgBox(e.MarginBounds.Right \ 100).
    Protected Overrides Sub OnPrintPage(e As PrintPageEventArgs)
        Try
            MyBase.OnPrintPage(e)
            Dim g As Graphics = e.Graphics
            ' From here on all lengths are in inches, matching the values handed to the table
            ' printer.
            g.PageUnit = GraphicsUnit.Inch
            ' Mono's libgdiplus ignores the page unit for text: it measures and places text in units
            ' of 1/96 in (fonts sized for a 96 dpi screen) and draws them as units of the surface
            ' below, points when printing and pixels in preview. There measured text is divided by
            ' TextScale, and DrawText scales text boxes by it and the drawing by TextZoom.
            Dim TextScale As Single = 1.0!, TextZoom As Single = 1.0!
            If Type.GetType("Mono.Runtime") IsNot Nothing Then
                TextScale = 96.0!
                ' Example: printing gives 72 / 96 = 0.75, so 96 text units become 72 points, which
                ' is one inch; a preview at 96 dpi gives 1.0.
                TextZoom = If(PrintController.IsPreview, g.DpiX, 72.0!) / TextScale
            End If
            Dim PrintWidth As Single, PrintHeight As Single
            ' MarginBounds are in hundredths of an inch, so a left bound of 100 gives 1.0 inch.
            Dim LeftMargin As Single = CSng(e.MarginBounds.Left / 100)
            Dim RightMargin As Single = CSng(e.MarginBounds.Right / 100)
            Dim TopMargin As Single = CSng(e.MarginBounds.Top / 100)
            Dim BottomMargin As Single = CSng(e.MarginBounds.Bottom / 100)
            PrintWidth = CSng(e.MarginBounds.Width / 100)
            PrintHeight = CSng(e.MarginBounds.Height / 100)

            ' When printing to a device, the Graphics origin lies at the printer's hard margin
            ' rather than the paper edge, so the margins are shifted by it. The preview draws from
            ' the paper edge and keeps them as given.
            If Not PrintController.IsPreview Then
                LeftMargin -= (e.PageSettings.HardMarginX / 100.0!)
                RightMargin -= (e.PageSettings.HardMarginX / 100.0!)
                TopMargin -= (e.PageSettings.HardMarginY / 100.0!)
                BottomMargin -= (e.PageSettings.HardMarginY / 100.0!)
            End If

            Dim CurrPosition As Single, PageDone As Boolean
            Dim PageHead As String = ""

            ' Builds the header text without the number, which is appended at draw time. With a
            ' description it reads like description - stamp - Page 3.
            If Len(m_PageHeaderDesc) > 0 Then
                PageHead = m_PageHeaderDesc & " - "
            End If
            PageHead &= m_DateStamp & " - Page "

            ' Measured once per job with the first page's Graphics; later pages reuse the height.
            If m_PageHeaderHeight = 0.0! Then
                m_PageHeaderHeight = g.MeasureString(PageHead, m_PageHeaderFont).Height / TextScale
            End If
            If m_PageHeaderHeight > 0.0! Then
                ' If the header would run into the table area, the table starts 0.1 inch below the
                ' header instead. Example: a 0.14 inch header and a 0.1 inch top margin give 0.19
                ' > 0.1, so the top margin becomes 0.24.
                If m_PageHeaderHeight + PAGE_HEAD_PAD > TopMargin Then
                    TopMargin = m_PageHeaderHeight + 0.1!
                End If
            End If
            ' Every report drawn on this page starts at this top margin; the table printer
            ' advances its own copy of the position.
            CurrPosition = TopMargin

            Dim HasData As Boolean, PrintOK As Boolean, Initialized As Boolean, LocalMore As Boolean
            Dim CurrReport As ReportTypes
            Dim PageBox As RectangleF
            Dim SF As StringFormat

            ' With no reports left, the page ends without HasMorePages, which ends the job.
            If m_Reports Is Nothing OrElse m_Index > m_Reports.Count - 1 Then Exit Sub

            PageDone = False
            ' Loops until a page is filled or the queue is used up. A report that prints nothing
            ' is passed over, and the next one is tried on the same page.
            Do While Not PageDone
                PrintOK = False
                HasData = False
                LocalMore = False
                Initialized = False

                CurrReport = m_Reports(m_Index)
                ' Hands the current page's Graphics and bounds to the table printer before any
                ' setup, because setup measures text with that Graphics.
                m_TablePrinter.InitBounds(g, PrintWidth, PrintHeight, LeftMargin, RightMargin, TopMargin, _
                                          BottomMargin, CurrPosition, TextScale, TextZoom)
                ' Initialized means a table is already loaded, either left over from this report's
                ' previous page or set up ahead by the skip loop below. Otherwise the current
                ' report is built now.
                If m_TablePrinter.Initialized Then
                    Initialized = True
                Else
                    Select Case CurrReport
                        Case ReportTypes.Hardware
                            If SetupHardwareReport() Then Initialized = True

                        Case ReportTypes.DialPlan
                            If SetupDialPlanReport() Then Initialized = True

                        Case ReportTypes.AudioGroupNames
                            If SetupGroupNamesReport() Then Initialized = True

                        Case ReportTypes.AudioGroupMems
                            If SetupGroupMembersReport() Then Initialized = True

                    End Select
                End If

                ' HasData here means the current report is finished, whether it printed to its
                ' end, failed or had nothing to print, so the index moves on.
                If Not Initialized Then
                    HasData = True
                Else
                    ' LocalMore comes back True when the table has rows or columns left for
                    ' another page. PrintOK is True once any table header was drawn.
                    PrintOK = m_TablePrinter.PrintTableData(LocalMore)

                    If PrintOK Then
                        ' The header box starts PAGE_HEAD_PAD from the corner and is as wide as
                        ' the page less that pad. PageBounds are in hundredths of an inch, like
                        ' the margins.
                        If m_PageHeaderHeight > 0.0! Then
                            PageBox = New RectangleF(PAGE_HEAD_PAD, PAGE_HEAD_PAD, _
                                                     CSng(e.PageBounds.Width / 100 - PAGE_HEAD_PAD), m_PageHeaderHeight)
                            SF = New StringFormat()
                            SF.FormatFlags = (StringFormatFlags.NoWrap Or StringFormatFlags.LineLimit)
                            SF.Trimming = StringTrimming.None
                            SF.Alignment = StringAlignment.Near
                            ' The page number is added only here, on pages where table output was
                            ' drawn, so a skipped report does not use up a number.
                            DrawText(g, PageHead & CStr(m_PageNum), m_PageHeaderFont, Brushes.Black, _
                                     PageBox, SF, TextScale, TextZoom)
                            SF.Dispose()
                        End If
                        m_PageNum += 1
                    End If

                    ' The report continues on the next page. The table printer keeps its cursor
                    ' and stays initialized, so the next call resumes it.
                    If PrintOK And LocalMore Then
                        PageDone = True
                        e.HasMorePages = True
                    Else
                        HasData = True
                    End If
                End If

                ' Moving on unloads the finished table so the next report is set up from scratch.
                If HasData Then
                    m_Index += 1
                    m_TablePrinter.InitTableSettings()
                    ' Later reports are set up ahead only after this page was drawn on.
                    ' SetupReport leaves the first one that succeeds loaded, and the next page
                    ' then finds it initialized.
                    If PrintOK Then
                        ' Following reports with nothing to print are skipped now, so another page
                        ' is requested only when a report is ready to print on it.
                        Do While m_Index <= m_Reports.Count - 1 AndAlso Not SetupReport(m_Reports(m_Index))
                            m_Index += 1
                        Loop
                    End If
                    ' There are three outcomes. Past the queue end, the job ends. After output, a
                    ' new page is requested for the next report. After no output, the loop tries
                    ' the next report on this same page.
                    If m_Index > m_Reports.Count - 1 Then
                        PageDone = True
                    ElseIf PrintOK Then
                        PageDone = True
                        e.HasMorePages = True
                    End If
                End If
            Loop
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Draws text into a box given in inches. With a TextScale other than 1 (Mono, see
    ''' OnPrintPage) the box cannot clip, as libgdiplus clips to the box converted by the page unit.
    ''' </summary>
    Private Shared Sub DrawText(g As Graphics, Text As String, TextFont As Font, TextBrush As Brush, _
                                Box As RectangleF, SF As StringFormat, TextScale As Single, TextZoom As Single)
        ' Example when printing: a box at 0.05 inch becomes 4.8 text units, and the 0.75 zoom
        ' draws it at 3.6 points, which is again 0.05 inch.
        If TextScale <> 1.0! Then
            Box = New RectangleF(Box.X * TextScale, Box.Y * TextScale, Box.Width * TextScale, Box.Height * TextScale)
            ' The NoClip flag is set on the caller's StringFormat and stays set after the call.
            SF.FormatFlags = SF.FormatFlags Or StringFormatFlags.NoClip
            g.ScaleTransform(TextZoom, TextZoom)
        End If
        g.DrawString(Text, TextFont, TextBrush, Box, SF)
        ' ResetTransform clears the zoom but not PageUnit, so inches stay in effect for later
        ' lines and measurements.
        If TextScale <> 1.0! Then g.ResetTransform()
    End Sub

    ''' <summary>
    ''' Dispatches to the setup function for a report kind and returns what it returns; an unknown
    ''' kind gives False and is passed over.
    ''' </summary>
    Private Function SetupReport(TypeToPrint As ReportTypes) As Boolean
        Select Case TypeToPrint
            Case ReportTypes.Hardware
                Return SetupHardwareReport()
            Case ReportTypes.DialPlan
                Return SetupDialPlanReport()
            Case ReportTypes.AudioGroupNames
                Return SetupGroupNamesReport()
            Case ReportTypes.AudioGroupMems
                Return SetupGroupMembersReport()
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Builds a two-column list of audio groups, dial code and name, with one row per group.
    ''' Nothing is set up unless at least one group has a non-blank name; once that holds, groups
    ''' with blank names are listed too.
    ''' </summary>
    Private Function SetupGroupNamesReport() As Boolean
        Dim result As Boolean, CurrCol As Integer, FieldName As String = ""
        Try
            result = False
            Dim GroupsExist As Boolean, newRow As DataRow
            Dim NumItems As Integer, DevTable As DataTable
            Dim ColInfo As ColumnInfo, ThisCol As DataColumn
            Dim pk(0) As DataColumn

            Dim LoadList As List(Of dbGroup) = Nothing
            ' InitTableSettings clears any previous table first, so columns from an earlier report
            ' do not carry over. The AndAlso chain stops at the first step that fails.
            If m_TablePrinter.InitTableSettings() AndAlso dbAccess.Groups_GetAllAvail(LoadList, False, False, False) AndAlso _
                LoadList.Count > 0 Then
                GroupsExist = False
                For CurrCol = 0 To LoadList.Count - 1
                    If Len(Trim(LoadList(CurrCol).GroupName)) > 0 Then
                        GroupsExist = True
                        Exit For
                    End If
                Next
                If GroupsExist Then
                    DevTable = New DataTable("Groups")
                    m_TablePrinter.Title = "Audio Groups"
                    m_TablePrinter.AllRowsFirst = True
                    ' Row lines stop at the right edge of the printed columns instead of running
                    ' to the right margin.
                    m_TablePrinter.FullRowLines = False

                    FieldName = "DialCode"
                    ThisCol = New DataColumn(FieldName, GetType(String))
                    ThisCol.AllowDBNull = False
                    ' The dial code is the primary key, so two groups with the same ID make
                    ' Rows.Add throw, and the Catch turns that into False.
                    pk(0) = ThisCol
                    DevTable.Columns.Add(ThisCol)
                    ColInfo = New ColumnInfo(FieldName, 1.0!, "Dial Code")
                    m_TablePrinter.AddColumn(ColInfo)

                    FieldName = "GroupName"
                    DevTable.Columns.Add(FieldName, GetType(System.String))
                    ColInfo = New ColumnInfo(FieldName, 2.0!, "Group Name")
                    m_TablePrinter.AddColumn(ColInfo)

                    DevTable.PrimaryKey = pk

                    NumItems = LoadList.Count
                    For CurrCol = 0 To NumItems - 1
                        newRow = DevTable.NewRow
                        newRow("DialCode") = LoadList(CurrCol).GroupID
                        newRow("GroupName") = LoadList(CurrCol).GroupName
                        DevTable.Rows.Add(newRow)
                    Next

                    ' The printer takes over the view, and InitTableSettings disposes it when the
                    ' report ends.
                    m_TablePrinter.DataForTable = DevTable.DefaultView

                    ' One fixed column: Dial Code is repeated at the left of each page across when
                    ' the names need another page.
                    m_TablePrinter.InitForPrinting(1)
                    result = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Builds a membership grid with one row per channel that can belong to groups and one column
    ''' per group. A cell holds X where the channel is a member and a dash otherwise.
    ''' </summary>
    Private Function SetupGroupMembersReport() As Boolean
        Dim result As Boolean, CurrCol As Integer
        Dim FieldName As String = ""
        Try
            result = False

            Dim MacNum As String, MapKey As String
            Dim Channel As Integer, Chan As Integer, MyDevType As Integer, BoxName As String = ""
            Dim ChanName As String = "", FieldVal As String, ChanMems As Integer
            Dim SaveRow As Boolean, newRow As DataRow
            Dim NumItems As Integer, DevTable As DataTable
            Dim ColInfo As ColumnInfo, ThisCol As DataColumn
            Dim pk(1) As DataColumn, GroupMem As dbGroupMember
            Dim SerCardList As List(Of Integer) = Nothing
            Dim DataRows As Dictionary(Of String, DataRow)
            Dim GroupList As List(Of dbGroup) = Nothing
            Dim BoxCounts As Dictionary(Of String, Integer) = Nothing
            Dim ChanList As List(Of dbChannelInfo) = Nothing
            Dim GroupMems As Dictionary(Of String, List(Of Integer))
            Dim MemList As Dictionary(Of String, dbGroupMember) = Nothing

            ' Setup needs at least one group and one channel; otherwise it returns False and the
            ' report is passed over.
            If m_TablePrinter.InitTableSettings() AndAlso dbAccess.Groups_GetAllAvail(GroupList, False, False, False) AndAlso _
                GroupList.Count > 0 AndAlso dbAccess.Channels_GetForGroupMems(ChanList) AndAlso _
                ChanList.Count > 0 Then

                ' DataRows maps a MAC;channel key to its row so membership can be marked later.
                ' GroupMems caches each serial card configuration that was read successfully,
                ' keyed by MAC, so it is read once per device.
                DataRows = New Dictionary(Of String, DataRow)
                GroupMems = New Dictionary(Of String, List(Of Integer))

                DevTable = New DataTable("Groups")
                m_TablePrinter.Title = "Audio Groups"
                m_TablePrinter.AllRowsFirst = True

                ' MacNum and Channel form the composite primary key but get no ColumnInfo, so they
                ' are stored for lookup and never printed.
                ThisCol = New DataColumn("MacNum", GetType(String))
                ThisCol.AllowDBNull = False
                pk(0) = ThisCol
                DevTable.Columns.Add(ThisCol)

                ThisCol = New DataColumn("Channel", GetType(Integer))
                ThisCol.AllowDBNull = False
                pk(1) = ThisCol
                DevTable.Columns.Add(ThisCol)

                FieldName = "DeviceDesc"
                DevTable.Columns.Add(FieldName, GetType(String))
                ColInfo = New ColumnInfo(FieldName, 1.6!, "Device")
                m_TablePrinter.AddColumn(ColInfo)

                FieldName = "ChannelDesc"
                DevTable.Columns.Add(FieldName, GetType(String))
                ColInfo = New ColumnInfo(FieldName, 1.6!, "Channel")
                m_TablePrinter.AddColumn(ColInfo)

                ' Each group's ID becomes both a column name and its header. A duplicate ID, or
                ' one equal to an existing column name, makes Columns.Add throw, and the setup
                ' returns False.
                For CurrCol = 0 To GroupList.Count - 1
                    FieldVal = GroupList(CurrCol).GroupID
                    ThisCol = New DataColumn(FieldVal, GetType(String))
                    ThisCol.DefaultValue = "-"
                    DevTable.Columns.Add(ThisCol)
                    ' Width 0 makes InitDimensions size the column from its header text plus
                    ' CELL_PAD.
                    ColInfo = New ColumnInfo(FieldVal, 0.0!, FieldVal)
                    ColInfo.HeaderAlign = StringAlignment.Center
                    ColInfo.DetailAlign = StringAlignment.Center
                    m_TablePrinter.AddColumn(ColInfo)
                Next

                DevTable.PrimaryKey = pk

                NumItems = ChanList.Count
                For CurrCol = 0 To NumItems - 1
                    SaveRow = False
                    MacNum = ChanList(CurrCol).MacNum
                    MyDevType = ChanList(CurrCol).DevType
                    Channel = ChanList(CurrCol).Channel
                    ' Channels of devices without serial cards always get a row. For serial-card
                    ' devices, the card model decides from the channel and the card list. A
                    ' serial-card type with no card model gets no rows.
                    If Not DEVINFO(MyDevType).HasSerialCards Then
                        SaveRow = True
                    ElseIf DEVINFO(MyDevType).CardInfo IsNot Nothing Then
                        If GroupMems.ContainsKey(MacNum) Then
                            SerCardList = GroupMems(MacNum)
                        Else
                            SerCardList = New List(Of Integer)
                            If dbAccess.SerialCards_GetConfig(MacNum, MyDevType, SerCardList) Then
                                GroupMems.Add(MacNum, SerCardList)
                            Else
                                ' A failed read passes Nothing on to HasGroupMems and is not
                                ' cached, so the read is tried again for the device's next
                                ' channel.
                                SerCardList = Nothing
                            End If
                        End If

                        If DEVINFO(MyDevType).CardInfo.HasGroupMems(Channel, SerCardList) Then
                            SaveRow = True
                        End If
                    End If

                    If SaveRow Then
                        ' The key joins the MAC and the zero-based channel with a semicolon, so a
                        ' channel listed twice gets one row.
                        MapKey = MacNum & ";" & Channel
                        If Not DataRows.ContainsKey(MapKey) Then
                            BoxName = ChanList(CurrCol).BoxName
                            If Len(BoxName) = 0 Then BoxName = MacNum
                            ' Channels are shown one-based, followed in brackets by the
                            ' description or, failing that, the dial code. Channel 0 with
                            ' description D shows as 1 : ( D ).
                            ChanName = CStr(Channel + 1)
                            If Len(ChanList(CurrCol).Description) > 0 Then
                                ChanName &= " : ( " & ChanList(CurrCol).Description & " )"
                            ElseIf Len(ChanList(CurrCol).DialCode) > 0 Then
                                ChanName &= " : ( " & ChanList(CurrCol).DialCode & " )"
                            End If
                            newRow = DevTable.NewRow
                            newRow("MacNum") = MacNum
                            newRow("Channel") = Channel
                            newRow("DeviceDesc") = BoxName
                            newRow("ChannelDesc") = ChanName
                            DevTable.Rows.Add(newRow)
                            DataRows.Add(MapKey, newRow)
                        End If
                    End If
                Next

                ' If the loaded channel counts cannot be read, Nothing is passed to the member
                ' lookup instead.
                If Not dbAccess.Boxes_GetLoadedChannelCounts(BoxCounts) Then
                    BoxCounts = Nothing
                End If

                NumItems = GroupList.Count
                For CurrCol = 0 To NumItems - 1
                    ' MemList is reused for every group and emptied before each lookup.
                    If MemList IsNot Nothing Then MemList.Clear()
                    FieldVal = GroupList(CurrCol).GroupID
                    If dbAccess.GroupMemList_GetLoadedByID(FieldVal, BoxCounts, MemList) AndAlso _
                        MemList.Count > 0 Then

                        For Each MemPair As KeyValuePair(Of String, dbGroupMember) In MemList
                            GroupMem = MemPair.Value
                            MacNum = GroupMem.ItemMac
                            ChanMems = GroupMem.ItemChannels
                            If ChanMems > 0 Then
                                ' Member channels are tested from 0 to ItemChannels - 1. Channels
                                ' that got no row in the first pass are ignored, so their
                                ' membership is not shown.
                                For Chan = 0 To ChanMems - 1
                                    MapKey = MacNum & ";" & Chan
                                    If DataRows.ContainsKey(MapKey) AndAlso GroupMem.IsMember(Chan) Then
                                        newRow = DataRows(MapKey)
                                        If newRow IsNot Nothing Then newRow(FieldVal) = "X"
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next

                ' A grid with no rows still sets up; PrintTableData then prints nothing and
                ' returns False, and the report is passed over.
                m_TablePrinter.DataForTable = DevTable.DefaultView

                ' Device and Channel are the two fixed columns repeated on every page across.
                m_TablePrinter.InitForPrinting(2)
                result = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Builds the dialing plan with one row per channel in list order, showing device, description,
    ''' dial code and caller ID. The rows have no key, so duplicates are kept.
    ''' </summary>
    Private Function SetupDialPlanReport() As Boolean
        Dim result As Boolean, CurrCol As Integer, FieldName As String = ""
        Try
            result = False
            Dim MacNum As String
            Dim Channel As Integer, MyDevType As Integer
            Dim ID As String, newRow As DataRow, ChanDesc As String
            Dim NumItems As Integer, DevTable As DataTable, MyFeatures As FeatureSet
            Dim MyFwRev As Version, SerCardList As List(Of Integer) = Nothing
            Dim ColInfo As ColumnInfo, OtherCID As String, Features As List(Of FeatureTypes)
            Dim AllFeatures As Dictionary(Of String, FeatureSet) = Nothing
            Dim ChanList As List(Of dbChannelInfo) = Nothing

            If m_TablePrinter.InitTableSettings() AndAlso dbAccess.Channels_GetInfo(ChanList) AndAlso _
                ChanList.Count > 0 Then
                Dim GroupMems As New Dictionary(Of String, List(Of Integer))
                ' Feature sets for all devices are fetched once for the feature types of the VPH
                ' group. If the fetch does not fill AllFeatures, each channel is checked with
                ' Nothing as its feature set.
                Features = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.VPH)
                If Features.Count > 0 Then dbAccess.Features_GetMultiSet(AllFeatures, Features, Nothing, False)

                'Define the columns
                DevTable = New DataTable("DialPlan")
                m_TablePrinter.Title = "Dialing Plan"

                ' All column bands of a block of rows print before the next block; see
                ' PrintTableData.
                m_TablePrinter.AllRowsFirst = False

                FieldName = "Device"
                DevTable.Columns.Add(FieldName, GetType(String))
                ColInfo = New ColumnInfo(FieldName, 1.75!, "Device")
                m_TablePrinter.AddColumn(ColInfo)

                FieldName = "Description"
                DevTable.Columns.Add(FieldName, GetType(String))
                ColInfo = New ColumnInfo(FieldName, 1.75!, "Description")
                m_TablePrinter.AddColumn(ColInfo)

                FieldName = "DialCode"
                DevTable.Columns.Add(FieldName, GetType(String))
                ColInfo = New ColumnInfo(FieldName, 1.0!, "Dial Code")
                m_TablePrinter.AddColumn(ColInfo)

                FieldName = "CallerID"
                DevTable.Columns.Add(FieldName, GetType(String))
                ColInfo = New ColumnInfo(FieldName, 1.5!, "Caller ID")
                m_TablePrinter.AddColumn(ColInfo)

                NumItems = ChanList.Count

                'List the actual content
                For CurrCol = 0 To NumItems - 1
                    MyFeatures = Nothing
                    OtherCID = String.Empty
                    MacNum = ChanList(CurrCol).MacNum
                    MyDevType = ChanList(CurrCol).DevType
                    Channel = ChanList(CurrCol).Channel
                    MyFwRev = ChanList(CurrCol).GetVersion()
                    ID = ChanList(CurrCol).BoxName
                    If String.IsNullOrWhiteSpace(ID) Then ID = ChanList(CurrCol).MacNum
                    ChanDesc = ChanList(CurrCol).Description
                    ' Concatenation binds looser than addition, so Channel + 1 is computed first,
                    ' and channel 0 shows as Channel 1.
                    If String.IsNullOrWhiteSpace(ChanDesc) Then ChanDesc = "Channel " & ChanList(CurrCol).Channel + 1

                    If AllFeatures IsNot Nothing AndAlso AllFeatures.ContainsKey(MacNum) Then
                        MyFeatures = AllFeatures(MacNum)
                    End If

                    ' The caller ID cell is filled only when the device type allows a channel
                    ' caller ID for this device's features and firmware. For serial-card devices,
                    ' the card model must also report an input on this channel. Otherwise the cell
                    ' stays empty.
                    If DEVINFO(MyDevType).AllowChannelCID(MyFeatures, MyFwRev) Then

                        If Not DEVINFO(MyDevType).HasSerialCards Then
                            OtherCID = ChanList(CurrCol).CIDName
                        ElseIf DEVINFO(MyDevType).CardInfo IsNot Nothing Then
                            ' Uses the same per-device cache of serial card configuration as the
                            ' group members report.
                            If GroupMems.ContainsKey(MacNum) Then
                                SerCardList = GroupMems(MacNum)
                            Else
                                SerCardList = New List(Of Integer)
                                If dbAccess.SerialCards_GetConfig(MacNum, MyDevType, SerCardList) Then
                                    GroupMems.Add(MacNum, SerCardList)
                                Else
                                    SerCardList = Nothing
                                End If
                            End If

                            If DEVINFO(MyDevType).CardInfo.HasInput(Channel, SerCardList) Then
                                OtherCID = ChanList(CurrCol).CIDName
                            End If
                        End If
                    End If

                    newRow = DevTable.NewRow
                    newRow("Device") = ID
                    newRow("Description") = ChanDesc
                    newRow("DialCode") = ChanList(CurrCol).DialCode
                    newRow("CallerID") = OtherCID
                    DevTable.Rows.Add(newRow)
                Next

                m_TablePrinter.DataForTable = DevTable.DefaultView
                ' Device and Description repeat on every page across.
                m_TablePrinter.InitForPrinting(2)
                result = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Builds the hardware list keyed by MAC, one row per box, with name, MAC, IP, type, channel
    ''' count and software revision.
    ''' </summary>
    Private Function SetupHardwareReport() As Boolean
        Dim result As Boolean, CurrCol As Integer, FieldName As String = ""
        Try
            result = False
            Dim DevType As Integer
            Dim newRow As DataRow, DevDesc As String
            Dim MyFwVersion As Version, MyStartupRev As String
            Dim DevTable As DataTable, ColInfo As ColumnInfo, ThisCol As DataColumn
            Dim pk(0) As DataColumn
            Dim ColList As List(Of dbBox) = Nothing
            Dim AllDevInfo As Dictionary(Of Integer, dbDevType) = Nothing

            If m_TablePrinter.InitTableSettings() AndAlso dbAccess.Boxes_GetAll(ColList, New BoxConditions()) AndAlso ColList.Count > 0 Then
                DevTable = New DataTable("Hardware")
                m_TablePrinter.Title = "Hardware"

                m_TablePrinter.AllRowsFirst = False

                FieldName = "DevName"
                DevTable.Columns.Add(FieldName, GetType(String))
                ColInfo = New ColumnInfo(FieldName, 1.75!, "Device Name")
                m_TablePrinter.AddColumn(ColInfo)

                FieldName = "MacNum"
                ThisCol = New DataColumn(FieldName, GetType(String))
                ThisCol.AllowDBNull = False
                ' MAC is the primary key, so a box listed twice makes Rows.Add throw, and the
                ' setup returns False.
                pk(0) = ThisCol
                DevTable.Columns.Add(ThisCol)
                ColInfo = New ColumnInfo(FieldName, 1.2!, "MAC Address")
                m_TablePrinter.AddColumn(ColInfo)

                FieldName = "IPAddr"
                DevTable.Columns.Add(FieldName, GetType(String))
                ColInfo = New ColumnInfo(FieldName, 1.1!, "IP Address")
                m_TablePrinter.AddColumn(ColInfo)

                FieldName = "DevType"
                DevTable.Columns.Add(FieldName, GetType(String))
                ColInfo = New ColumnInfo(FieldName, 1.5!, "Device Type")
                m_TablePrinter.AddColumn(ColInfo)

                FieldName = "Channels"
                DevTable.Columns.Add(FieldName, GetType(String))
                ColInfo = New ColumnInfo(FieldName, 0.8!, "Channels")
                ColInfo.HeaderAlign = StringAlignment.Center
                ColInfo.DetailAlign = StringAlignment.Center
                m_TablePrinter.AddColumn(ColInfo)

                FieldName = "Rev"
                DevTable.Columns.Add(FieldName, GetType(String))
                ColInfo = New ColumnInfo(FieldName, 1.0!, "Rev")
                m_TablePrinter.AddColumn(ColInfo)

                DevTable.PrimaryKey = pk

                ' Device type descriptions are read once. If AllDevInfo stays Nothing or lacks a
                ' type, that box's type cell stays empty.
                dbAccess.DevTypes_GetAll(AllDevInfo)
                For CurrCol = 0 To ColList.Count - 1
                    ' A row is kept unless hiding is on and the box is in the bad password state;
                    ' with hiding off, all boxes are listed.
                    If Not m_HideBadPasswd Or ColList(CurrCol).ScanState <> ScanStates.StateBadPasswd Then
                        DevDesc = ""
                        DevType = ColList(CurrCol).DevType
                        MyFwVersion = ColList(CurrCol).GetVersion()
                        MyStartupRev = ColList(CurrCol).StartupRev
                        If AllDevInfo IsNot Nothing AndAlso AllDevInfo.ContainsKey(DevType) Then
                            DevDesc = AllDevInfo(DevType).Description
                            DevDesc = DEVINFO.BuildDevTypeDesc(DevDesc, DevType, ColList(CurrCol).OneWayFlag)
                        End If
                        newRow = DevTable.NewRow
                        newRow("DevName") = ColList(CurrCol).BoxName
                        newRow("MacNum") = ColList(CurrCol).MacNum
                        newRow("IPAddr") = ColList(CurrCol).IPAddr
                        newRow("DevType") = DevDesc
                        newRow("Channels") = ColList(CurrCol).Channels
                        newRow("Rev") = DEVINFO.FixSoftwareRev(MyFwVersion, MyStartupRev, DevType)
                        DevTable.Rows.Add(newRow)
                    End If
                Next

                ' When all boxes were hidden, the table printer is cleared and False is returned,
                ' so the report is passed over.
                If DevTable.Rows.Count = 0 Then
                    m_TablePrinter.InitTableSettings()
                Else
                    m_TablePrinter.DataForTable = DevTable.DefaultView
                    ' Device Name and MAC Address repeat on every page across.
                    m_TablePrinter.InitForPrinting(2)
                    result = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Lays a DataView out as a titled grid with a header row, splitting it over pages both down
    ''' and across. The first m_FirstDataCol columns are fixed and repeat on each page; the rest
    ''' print in bands that fit between the margins. m_CurrRow and m_CurrCol mark where the next
    ''' page resumes, and m_CurrPosition is the vertical cursor for the current page.
    ''' </summary>
    Private Class clsTablePrinter

        ''' <summary>
        ''' Space in inches added to a header's measured width when a column is auto-sized.
        ''' </summary>
        Private Const CELL_PAD As Single = 0.2!
        ''' <summary>
        ''' Gap in inches between the line under the headers and the first detail row.
        ''' </summary>
        Private Const HEAD_LINE_PAD As Single = 0.03!
        ''' <summary>
        ''' Gap in inches between the title and the header row.
        ''' </summary>
        Private Const TITLE_PAD As Single = 0.2!
        Private Const INIT_CELL_WIDTH As Single = 1.0!
        ''' <summary>
        ''' Row heights used before InitDimensions measures the fonts.
        ''' </summary>
        Private Const INIT_CELL_HEIGHT As Single = 0.5!

        Private g As Graphics
        Private m_Width As Single = 0.0!
        Private m_Height As Single = 0.0!
        Private m_LeftMargin As Single = 0.0!
        Private m_RightMargin As Single = 0.0!
        Private m_TopMargin As Single = 0.0!
        Private m_BottomMargin As Single = 0.0!
        ''' <summary>
        ''' Vertical cursor in inches. InitBounds resets it on each page, and it advances as the
        ''' title, header and rows are drawn.
        ''' </summary>
        Private m_CurrPosition As Single = 0.0!
        Private m_TextScale As Single = 1.0!
        ''' <summary>
        ''' Text scale and zoom from OnPrintPage. They are passed on to DrawText and used to turn
        ''' measured text into inches.
        ''' </summary>
        Private m_TextZoom As Single = 1.0!

        ''' <summary>
        ''' True prints all rows of one column band before the next band; False prints all bands of
        ''' one block of rows before the next block.
        ''' </summary>
        Private m_AllRowsFirst As Boolean = True
        ''' <summary>
        ''' True runs row lines and the title width to the right margin; False stops them at the
        ''' right edge of the printed columns.
        ''' </summary>
        Private m_FullRowLines As Boolean = True
        Private m_Initialized As Boolean = False
        Private m_Title As String = ""
        ''' <summary>
        ''' First non-fixed column to print on the next page.
        ''' </summary>
        Private m_CurrCol As Integer = 0
        ''' <summary>
        ''' First row to print on the next page.
        ''' </summary>
        Private m_CurrRow As Integer = 0
        ''' <summary>
        ''' Count of leading columns repeated on every page, set by InitForPrinting.
        ''' </summary>
        Private m_FirstDataCol As Integer = 0
        Private m_TitleHeight As Single = 0.0!
        Private m_HeaderRowHeight As Single = INIT_CELL_HEIGHT
        Private m_DetailRowHeight As Single = INIT_CELL_HEIGHT

        Private m_TitleFont As Font = Nothing
        Private m_HeaderFont As Font = Nothing
        Private m_DetailFont As Font = Nothing
        Private m_TitleBrush As Brush = Brushes.Black
        Private m_HeaderBrush As Brush = Brushes.Black
        Private m_DetailBrush As Brush = Brushes.Black
        ''' <summary>
        ''' View of the report's DataTable, disposed when the table is unloaded.
        ''' </summary>
        Private m_DataView As DataView = Nothing
        ''' <summary>
        ''' Columns in print order; the list is created by the InitTableSettings call in the
        ''' constructor.
        ''' </summary>
        Private m_Columns As List(Of ColumnInfo) = Nothing
        Private m_TitleAlign As StringAlignment = StringAlignment.Center

        Public Sub New()
            Try
                InitTableSettings()
                ' Fonts survive InitTableSettings, which resets only layout and data.
                m_TitleFont = New Font("Arial", 14, FontStyle.Regular, GraphicsUnit.Point)
                m_HeaderFont = New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Point)
                m_DetailFont = New Font("Arial", 8, FontStyle.Regular, GraphicsUnit.Point)
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Called on every page, because each page brings a new Graphics. All values but the last two
        ''' (see OnPrintPage) are in inches.
        ''' </summary>
        Public Function InitBounds(myGraph As Graphics, myWidth As Single, myHeight As Single, _
                                   myLeft As Single, myRight As Single, myTop As Single, _
                                   myBottom As Single, myCurrPosition As Single, myTextScale As Single, _
                                   myTextZoom As Single) As Boolean
            Dim result As Boolean
            Try
                ' g is kept for all later measuring and drawing until the next InitBounds, so it
                ' must be the current page's Graphics.
                g = myGraph
                m_Width = myWidth
                m_Height = myHeight
                m_LeftMargin = myLeft
                m_RightMargin = myRight
                m_TopMargin = myTop
                m_BottomMargin = myBottom
                m_CurrPosition = myCurrPosition
                m_TextScale = myTextScale
                m_TextZoom = myTextZoom
                result = True
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                result = False
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Measures the title, header and detail row heights, all in inches, and fills in widths
        ''' for columns given as 0. Returns False when no columns are defined. Needs g from
        ''' InitBounds.
        ''' </summary>
        Private Function InitDimensions() As Boolean
            Dim result As Boolean, NumCols As Integer
            Try
                result = False
                Dim MyFont As Font, ColHead As String

                Dim HeadHeight As Single = 0.0!, DetailHeight As Single = 0.0!, ColWidth As Single

                If Len(m_Title) = 0 Then
                    m_TitleHeight = 0.0!
                Else
                    ' Measured text is divided by m_TextScale to get inches; the scale is 1
                    ' outside Mono.
                    m_TitleHeight = g.MeasureString(m_Title, m_TitleFont).Height / m_TextScale
                End If

                Dim CI As ColumnInfo, TestStr As String, TxtSpec As New StringBuilder(100)
                ' Builds the printable ASCII characters from ! to ~ so the detail row height
                ' covers the tallest glyph of each font.
                For CurrRow = 33 To 126
                    TxtSpec.Append(ChrW(CurrRow))
                Next
                TestStr = TxtSpec.ToString

                If m_Columns IsNot Nothing AndAlso m_Columns.Count > 0 Then
                    For NumCols = 0 To m_Columns.Count - 1
                        CI = GetColumn(NumCols)
                        ColHead = CI.HeaderText
                        If CI.HeaderFont Is Nothing Then
                            MyFont = m_HeaderFont
                        Else
                            MyFont = CI.HeaderFont
                        End If

                        ' The header row height is the tallest header among all columns, not just
                        ' those on one page.
                        HeadHeight = Math.Max(g.MeasureString(ColHead, MyFont).Height / m_TextScale, HeadHeight)

                        ' Example: a header measuring 0.15 inch gets width 0.35, while an empty
                        ' header or a zero measure gives 1 inch. Widths set here stay in the
                        ' ColumnInfo for the rest of the report.
                        If CI.Width = 0.0! Then
                            If Len(ColHead) = 0 Then
                                m_Columns(NumCols).Width = 1.0!
                            Else
                                ColWidth = g.MeasureString(ColHead, MyFont).Width / m_TextScale
                                If ColWidth = 0.0! Then
                                    ColWidth = 1.0!
                                Else
                                    ColWidth += CELL_PAD
                                End If
                                m_Columns(NumCols).Width = ColWidth
                            End If
                        End If

                        If CI.DetailFont Is Nothing Then
                            MyFont = m_DetailFont
                        Else
                            MyFont = CI.DetailFont
                        End If
                        DetailHeight = Math.Max(g.MeasureString(TestStr, MyFont).Height / m_TextScale, DetailHeight)
                    Next

                    m_HeaderRowHeight = HeadHeight
                    m_DetailRowHeight = DetailHeight

                    result = True
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                result = False
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Checks the column setup, rewinds the cursor to row 0 and the first data column, and
        ''' measures the layout. FirstData counts the fixed leading columns: a negative value is
        ''' treated as 0, and a value that leaves no data column fails. FoundErrors holds True while
        ''' the setup is valid. Example: the hardware report's six columns with FirstData 2 keep
        ''' Device Name and MAC Address fixed and start data at column 2.
        ''' </summary>
        Public Function InitForPrinting(FirstData As Integer) As Boolean
            Dim result As Boolean, FoundErrors As Boolean
            Try
                FoundErrors = True

                If m_Columns Is Nothing Then
                    FoundErrors = False
                ElseIf m_Columns.Count = 0 Then
                    FoundErrors = False
                ElseIf FirstData < 0 Then
                    FirstData = 0
                ElseIf FirstData > m_Columns.Count - 1 Then
                    FoundErrors = False
                End If

                If FoundErrors Then
                    m_CurrRow = 0
                    m_CurrCol = FirstData
                    m_FirstDataCol = FirstData
                End If

                If FoundErrors AndAlso Not InitDimensions() Then
                    FoundErrors = False
                End If

                result = FoundErrors
            Catch ex As Exception
                FoundErrors = False
                Trace.WriteLine(ex.ToString)
                result = FoundErrors
            Finally
                ' Initialized takes the outcome whether it succeeded or not; OnPrintPage reads it
                ' to decide whether to resume or to set up a report.
                m_Initialized = FoundErrors
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Unloads the current table. It clears the title, columns and cursor, restores layout
        ''' defaults, disposes the data view and marks the printer uninitialized. Fonts, brushes and
        ''' page bounds are kept.
        ''' </summary>
        Public Function InitTableSettings() As Boolean
            Dim result As Boolean
            Try
                m_Title = ""
                m_CurrCol = 0
                m_CurrRow = 0
                m_FirstDataCol = 0
                m_TitleHeight = 0.0!
                m_AllRowsFirst = True
                m_FullRowLines = True
                m_HeaderRowHeight = INIT_CELL_HEIGHT
                m_DetailRowHeight = INIT_CELL_HEIGHT
                m_TitleAlign = StringAlignment.Center

                If m_Columns Is Nothing Then
                    m_Columns = New List(Of ColumnInfo)
                Else
                    m_Columns.Clear()
                End If

                If m_DataView IsNot Nothing Then
                    m_DataView.Dispose()
                    m_DataView = Nothing
                End If

                result = True
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                result = False
            Finally
                m_Initialized = False
            End Try
            Return result
        End Function

        Public Property AllRowsFirst() As Boolean
            Get
                Return m_AllRowsFirst
            End Get
            Set(Value As Boolean)
                m_AllRowsFirst = Value
            End Set
        End Property

        ''' <summary>
        ''' The assigned view belongs to the printer from then on and is disposed by
        ''' InitTableSettings.
        ''' </summary>
        Public Property DataForTable() As DataView
            Get
                Return m_DataView
            End Get
            Set(Value As DataView)
                m_DataView = Value
            End Set
        End Property

        Public Property DetailBrush() As Brush
            Get
                Return m_DetailBrush
            End Get
            Set(Value As Brush)
                m_DetailBrush = Value
            End Set
        End Property

        Public Property DetailFont() As Font
            Get
                Return m_DetailFont
            End Get
            Set(Value As Font)
                m_DetailFont = Value
            End Set
        End Property

        Public Property FullRowLines() As Boolean
            Get
                Return m_FullRowLines
            End Get
            Set(Value As Boolean)
                m_FullRowLines = Value
            End Set
        End Property

        Public Property HeaderBrush() As Brush
            Get
                Return m_HeaderBrush
            End Get
            Set(Value As Brush)
                m_HeaderBrush = Value
            End Set
        End Property

        Public Property HeaderFont() As Font
            Get
                Return m_HeaderFont
            End Get
            Set(Value As Font)
                m_HeaderFont = Value
            End Set
        End Property

        ''' <summary>
        ''' True between a successful InitForPrinting and the next InitTableSettings.
        ''' </summary>
        Public ReadOnly Property Initialized() As Boolean
            Get
                Return m_Initialized
            End Get
        End Property

        Public Property Title() As String
            Get
                Return m_Title
            End Get
            Set(Value As String)
                m_Title = Value
            End Set
        End Property

        Public Property TitleAlign() As StringAlignment
            Get
                Return m_TitleAlign
            End Get
            Set(Value As StringAlignment)
                m_TitleAlign = Value
            End Set
        End Property

        Public Property TitleBrush() As Brush
            Get
                Return m_TitleBrush
            End Get
            Set(Value As Brush)
                m_TitleBrush = Value
            End Set
        End Property

        Public Property TitleFont() As Font
            Get
                Return m_TitleFont
            End Get
            Set(Value As Font)
                m_TitleFont = Value
            End Set
        End Property

        ''' <summary>
        ''' Appends a column. The order of adding is the print order, and the fixed columns counted
        ''' by InitForPrinting are the first ones added. Returns False for Nothing or when the list
        ''' does not exist yet.
        ''' </summary>
        Public Function AddColumn(ci As ColumnInfo) As Boolean
            Dim result As Boolean
            Try
                result = False
                If ci IsNot Nothing And m_Columns IsNot Nothing Then
                    m_Columns.Add(ci)
                    result = True
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                result = False
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Removes the columns but leaves the data, cursor and Initialized as they are.
        ''' </summary>
        Public Sub ClearColumns()
            Try
                If m_Columns IsNot Nothing Then m_Columns.Clear()
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Returns Nothing for an index outside the list.
        ''' </summary>
        Public Function GetColumn(Index As Integer) As ColumnInfo
            Dim result As ColumnInfo = Nothing
            Try
                If m_Columns IsNot Nothing AndAlso m_Columns.Count > 0 AndAlso _
                    (Index >= 0 And Index <= m_Columns.Count - 1) Then
                    result = m_Columns(Index)
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                result = Nothing
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Returns the cell as text, with Nothing or DBNull giving an empty string. An unknown
        ''' field name throws inside and also yields an empty string.
        ''' </summary>
        Private Function GetFieldText(row As DataRowView, fieldName As String) As String
            Dim result As String = "", value As Object = Nothing
            Try
                If m_DataView IsNot Nothing Then
                    value = row(fieldName)
                    If value IsNot Nothing AndAlso Not IsDBNull(value) Then
                        result = value.ToString()
                    End If
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Draws as much of the loaded table as fits between m_CurrPosition and the bottom margin,
        ''' then moves the cursor for the next page. Returns True once any header row was drawn.
        ''' MoreToPrint is True when rows or column bands remain; any layout failure forces it to
        ''' False so the caller ends the report.
        ''' </summary>
        Public Function PrintTableData(ByRef MoreToPrint As Boolean) As Boolean
            Dim result As Boolean, AllOK As Boolean = True
            Dim CurrRow As Integer, CurrColumn As Integer, FirstRow As Integer
            Dim FirstZone As Integer, SecondZone As Integer, ZoneStep As Integer
            Dim StartY As Single, LastRowIndex As Integer, LastColumn As Integer
            Dim ColumnsOnPage As Integer, RowPage As Boolean, RightSide As Single, ColHeadWidth As Single
            Dim LinePen As Pen = Nothing, FullRowPen As Pen = Nothing, CellRow As DataRowView
            Try
                MoreToPrint = False
                result = False
                RowPage = True

                'm_FullRowLines True to draw lines to the right margin
                'm_FullRowLines False to draw lines at the printable limit

                If m_Columns IsNot Nothing And m_DataView IsNot Nothing AndAlso _
                    m_Columns.Count > 0 AndAlso m_DataView.Count > 0 Then
                    ' Pen widths are in inches under PageUnit Inch. 10 / DpiX is ten device dots,
                    ' about 0.017 inch at 600 dpi, and the row pen is one dot.
                    LinePen = New Pen(Color.Black, 10.0! / g.DpiX)
                    FullRowPen = New Pen(Color.Gray, 1.0! / g.DpiX)
                    ' StartY keeps the table's top for the title, which is placed there on every
                    ' pass.
                    StartY = m_CurrPosition
                    If m_TitleHeight > 0.0! Then
                        m_CurrPosition += m_TitleHeight + TITLE_PAD
                    End If

                    ' A page gets more than one pass only when a whole band fits and the next band
                    ' is placed below it; see the check after the zone loop.
                    Do While RowPage
                        RowPage = False
                        MoreToPrint = False
                        LastRowIndex = -1 : LastColumn = -1 : CurrColumn = -1 : FirstRow = m_CurrRow

                        ' The header decides which columns are on this page: LastColumn is the
                        ' last one drawn and RightSide is its right edge.
                        If PrintHeaderRow(LastColumn, RightSide) Then
                            result = True

                            If m_FullRowLines Then
                                RightSide = m_RightMargin
                                ' In this mode the title spans the full printable width.
                                ColHeadWidth = m_Width
                            Else
                                ColHeadWidth = RightSide - m_LeftMargin
                            End If

                            PrintTitle(StartY, ColHeadWidth)

                            ' The thick line sits under the header row, and HEAD_LINE_PAD
                            ' separates it from the first detail row.
                            m_CurrPosition += m_HeaderRowHeight
                            g.DrawLine(LinePen, m_LeftMargin, m_CurrPosition, RightSide, m_CurrPosition)
                            m_CurrPosition += HEAD_LINE_PAD

                            ' Rows start from m_CurrRow, where the previous page stopped.
                            For CurrRow = m_CurrRow To m_DataView.Count - 1
                                ' A row is drawn only if it ends above the bottom margin. If even
                                ' the first row of this pass does not fit, the table cannot
                                ' progress and AllOK turns False.
                                If m_CurrPosition + m_DetailRowHeight > m_BottomMargin Then
                                    If CurrRow = m_CurrRow Then
                                        AllOK = False
                                    End If
                                    Exit For
                                Else
                                    CellRow = m_DataView(CurrRow)
                                    CurrColumn = -1
                                    If Not PrintDetailRow(CellRow, CurrColumn) Then
                                        AllOK = False
                                        Exit For
                                    Else
                                        result = True
                                        ' Detail rows use the same widths as the header, so a row
                                        ' that ends on a different last column stops printing.
                                        If CurrColumn <> LastColumn Then
                                            AllOK = False
                                            Exit For
                                        Else
                                            LastRowIndex = CurrRow
                                            m_CurrPosition += m_DetailRowHeight
                                            g.DrawLine(FullRowPen, m_LeftMargin, m_CurrPosition, RightSide, _
                                                       m_CurrPosition)
                                        End If
                                    End If
                                End If
                            Next

                            ' The zones decide where the next page resumes. Example: 30 rows with
                            ' 25 per page, and data columns 2 to 9 fitting out of 2 to 14.
                            ' AllRowsFirst True prints rows 0-24 and then 25-29 of columns 2-9,
                            ' then the same rows of columns 10-14. False prints rows 0-24 for
                            ' columns 2-9 and then 10-14, then rows 25-29 the same way.
                            If AllOK Then
                                If m_AllRowsFirst Then
                                    FirstZone = 1
                                    SecondZone = 2
                                    ZoneStep = 1
                                Else
                                    FirstZone = 2
                                    SecondZone = 1
                                    ZoneStep = -1
                                End If

                                For ColumnsOnPage = FirstZone To SecondZone Step ZoneStep
                                    If ColumnsOnPage = 1 AndAlso AllOK AndAlso MoreToPrint = False AndAlso _
                                        LastRowIndex < m_DataView.Count - 1 Then
                                        ' If no row past the starting one was drawn there is no
                                        ' progress, so printing stops instead of repeating the
                                        ' page.
                                        If LastRowIndex < m_CurrRow Then
                                            'Issue error, didn't handle printing all columns on a row on the page
                                            AllOK = False
                                        Else
                                            m_CurrRow = LastRowIndex + 1
                                            If m_AllRowsFirst = False Then m_CurrCol = m_FirstDataCol
                                            MoreToPrint = True
                                        End If
                                    End If

                                    '2nd Zone: Other Channel Data
                                    If ColumnsOnPage = 2 AndAlso AllOK AndAlso MoreToPrint = False AndAlso _
                                        LastColumn < m_Columns.Count - 1 Then
                                        ' If the header ended before the current data column, for
                                        ' example when a fixed column alone passes the right
                                        ' margin, there is no progress and printing stops.
                                        If LastColumn < m_CurrCol Then
                                            'Issue error, there was infinite loop build in
                                            AllOK = False
                                        Else
                                            m_CurrCol = LastColumn + 1
                                            If m_AllRowsFirst Then m_CurrRow = 0
                                            MoreToPrint = True
                                        End If
                                    End If

                                    If AllOK = False Then
                                        Exit For
                                    ElseIf MoreToPrint Then
                                        Exit For
                                    End If

                                Next

                                'If THIS page has entire table on it, and additional rows will fit on the page,
                                'then move m_CurrPosition to just under the previous row before attempting to
                                'run this routine again. It will then print as many rows as will fit on the page.
                                'This is meant to help a nearly perfect fit to stop a page break.

                                If AllOK AndAlso MoreToPrint AndAlso FirstRow = 0 AndAlso _
                                    LastRowIndex = m_DataView.Count - 1 AndAlso _
                                    (m_CurrPosition + TITLE_PAD + m_HeaderRowHeight + HEAD_LINE_PAD + _
                                    m_DataView.Count * m_DetailRowHeight) < m_BottomMargin Then

                                    'It may not be possible to set the position back by just the row height
                                    'and a set padding, since desired row may have no data, or less data than
                                    'the ending data row.
                                    'Alternate method is to walk from the bottom up adding enough rows to 
                                    'fill the page and then run this routine again.

                                    m_CurrPosition += TITLE_PAD
                                    RowPage = True
                                End If

                            End If

                        End If
                    Loop
                End If
                ' Any failure ends the table; the caller sees no more pages for it and moves to
                ' the next report.
                If AllOK = False Then MoreToPrint = False
            Catch ex As Exception
                MoreToPrint = False
                Trace.WriteLine(ex.ToString)
            Finally
                ' The pens are made per call and freed here on every path.
                If LinePen IsNot Nothing Then
                    LinePen.Dispose()
                    LinePen = Nothing
                End If
                If FullRowPen IsNot Nothing Then
                    FullRowPen.Dispose()
                    FullRowPen = Nothing
                End If
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Draws the fixed columns, then the columns from m_CurrCol, left to right, stopping at the
        ''' first one that would pass the right margin. Example: margins of 0.5 and 8.0 inches with
        ''' widths 1.75, 1.2, 1.1, 1.5, 0.8 and 1.0 end at 2.25, 3.45, 4.55, 6.05, 6.85 and 7.85, so
        ''' all six fit. Returns whether any header was drawn.
        ''' </summary>
        Private Function PrintHeaderRow(ByRef LastColumn As Integer, ByRef RightSide As Single) As Boolean
            Dim result As Boolean, FoundErrors As Boolean, FirstPass As Integer
            Dim StartCol As Integer, LastCol As Integer, MyFont As Font
            Dim MyBrush As Brush, CellText As String, printed As Boolean = Nothing
            Try
                FoundErrors = False
                printed = False
                LastColumn = -1
                ' RightSide stays at the right margin when nothing is drawn.
                RightSide = m_RightMargin
                If m_Columns IsNot Nothing And m_DataView IsNot Nothing AndAlso _
                    m_Columns.Count > 0 Then
                    Dim HeadPos As New RectangleF(m_LeftMargin, m_CurrPosition, 1.0!, m_HeaderRowHeight)
                    Dim SF As New StringFormat()
                    SF.FormatFlags = (StringFormatFlags.NoWrap Or StringFormatFlags.LineLimit)
                    SF.Trimming = StringTrimming.EllipsisCharacter
                    Dim CI As ColumnInfo

                    ' Zone 1 draws the fixed columns and is skipped when there are none; zone 2
                    ' draws the current band.
                    If m_FirstDataCol > 0 Then
                        FirstPass = 1
                    Else
                        FirstPass = 2
                    End If

                    For PrintZone = FirstPass To 2
                        If PrintZone = 1 Then
                            StartCol = 0
                            LastCol = m_FirstDataCol - 1
                        Else
                            StartCol = m_CurrCol
                            LastCol = m_Columns.Count - 1
                        End If

                        For CurrCol = StartCol To LastCol
                            CI = GetColumn(CurrCol)
                            CellText = CI.HeaderText

                            If CI.HeaderFont Is Nothing Then
                                MyFont = m_HeaderFont
                            Else
                                MyFont = CI.HeaderFont
                            End If

                            If CI.HeaderBrush Is Nothing Then
                                MyBrush = m_HeaderBrush
                            Else
                                MyBrush = CI.HeaderBrush
                            End If

                            HeadPos.Width = CI.Width
                            SF.Alignment = CI.HeaderAlign

                            If HeadPos.X + HeadPos.Width > m_RightMargin Then
                                FoundErrors = True
                            Else
                                ' Each cell gets its column's width and the full row height; long
                                ' text is cut with an ellipsis rather than wrapped.
                                DrawText(g, CellText, MyFont, MyBrush, HeadPos, SF, m_TextScale, m_TextZoom)
                                printed = True
                                LastColumn = CurrCol
                                HeadPos.X += HeadPos.Width
                                RightSide = HeadPos.X
                            End If
                            If FoundErrors Then Exit For
                        Next

                        If FoundErrors Then Exit For
                    Next
                    SF.Dispose()
                End If
                result = printed
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                result = printed
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Draws one row with the same column choice and widths as PrintHeaderRow, so its
        ''' LastColumn should equal the header's. A column with no field name prints blank.
        ''' </summary>
        Private Function PrintDetailRow(row As DataRowView, ByRef LastColumn As Integer) As Boolean
            Dim result As Boolean, FoundErrors As Boolean, FirstPass As Integer
            Dim FieldName As String, StartCol As Integer, LastCol As Integer, MyFont As Font
            Dim MyBrush As Brush, CellText As String, printed As Boolean = Nothing
            Try
                FoundErrors = False
                printed = False
                LastColumn = -1
                If m_Columns IsNot Nothing And m_DataView IsNot Nothing AndAlso _
                    m_Columns.Count > 0 Then
                    Dim HeadPos As New RectangleF(m_LeftMargin, m_CurrPosition, 1.0!, m_DetailRowHeight)
                    Dim SF As New StringFormat()
                    SF.FormatFlags = (StringFormatFlags.NoWrap Or StringFormatFlags.LineLimit)
                    SF.Trimming = StringTrimming.EllipsisCharacter
                    Dim CI As ColumnInfo

                    If m_FirstDataCol > 0 Then
                        FirstPass = 1
                    Else
                        FirstPass = 2
                    End If

                    For PrintZone = FirstPass To 2
                        If PrintZone = 1 Then
                            StartCol = 0
                            LastCol = m_FirstDataCol - 1
                        Else
                            StartCol = m_CurrCol
                            LastCol = m_Columns.Count - 1
                        End If

                        For CurrCol = StartCol To LastCol
                            CI = GetColumn(CurrCol)
                            FieldName = CI.FieldName
                            If Len(FieldName) = 0 Then
                                CellText = ""
                            Else
                                CellText = GetFieldText(row, FieldName)
                            End If

                            If CI.DetailFont Is Nothing Then
                                MyFont = m_DetailFont
                            Else
                                MyFont = CI.DetailFont
                            End If

                            If CI.DetailBrush Is Nothing Then
                                MyBrush = m_DetailBrush
                            Else
                                MyBrush = CI.DetailBrush
                            End If

                            HeadPos.Width = CI.Width
                            SF.Alignment = CI.DetailAlign

                            ' This is the same right-margin test as the header's, so the row stops
                            ' at the same column.
                            If HeadPos.X + HeadPos.Width > m_RightMargin Then
                                FoundErrors = True
                            Else
                                DrawText(g, CellText, MyFont, MyBrush, HeadPos, SF, m_TextScale, m_TextZoom)
                                printed = True
                                LastColumn = CurrCol
                                HeadPos.X += HeadPos.Width
                            End If
                            If FoundErrors Then Exit For
                        Next

                        If FoundErrors Then Exit For
                    Next
                    SF.Dispose()
                End If
                result = printed
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                result = printed
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Draws the title at TitlePos from the left margin across TitleWidth, or across the full
        ''' printable width when that is 0 or less. Nothing is drawn without a title and a measured
        ''' title height.
        ''' </summary>
        Private Function PrintTitle(TitlePos As Single, TitleWidth As Single) As Boolean
            Dim result As Boolean, printed As Boolean
            Try
                printed = False
                If Len(m_Title) > 0 And m_TitleHeight > 0.0! Then
                    If TitleWidth <= 0.0! Then TitleWidth = m_Width

                    Dim HeadPos As New RectangleF(m_LeftMargin, TitlePos, TitleWidth, m_TitleHeight)
                    Dim SF As New StringFormat()
                    SF.FormatFlags = (StringFormatFlags.NoWrap Or StringFormatFlags.LineLimit)
                    SF.Trimming = StringTrimming.None
                    SF.Alignment = m_TitleAlign
                    DrawText(g, m_Title, m_TitleFont, m_TitleBrush, HeadPos, SF, m_TextScale, m_TextZoom)
                    SF.Dispose()
                    printed = True
                End If
                result = printed
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                result = printed
            End Try
            Return result
        End Function

    End Class

    ''' <summary>
    ''' Layout of one printed column: the DataView field it shows, its header, its width in inches,
    ''' and optional fonts, brushes and alignments. A width of 0 asks InitDimensions to size it, and
    ''' fonts and brushes left Nothing fall back to the table printer's defaults.
    ''' </summary>
    Private Class ColumnInfo

        Private m_Width As Single = 0.0!
        Private m_FieldName As String = ""
        Private m_HeaderText As String = ""
        Private m_HeaderFont As Font = Nothing
        Private m_DetailFont As Font = Nothing
        Private m_HeaderBrush As Brush = Nothing
        Private m_DetailBrush As Brush = Nothing
        Private m_HeaderAlign As StringAlignment = StringAlignment.Near
        Private m_DetailAlign As StringAlignment = StringAlignment.Near

        Public Sub New(ColField As String, ColWidth As Single, ColHeaderText As String)

            Try
                m_FieldName = ColField
                m_Width = ColWidth
                m_HeaderText = ColHeaderText
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
        End Sub

        Public Property Width() As Single
            Get
                Return m_Width
            End Get
            Set(Value As Single)
                m_Width = Value
            End Set
        End Property

        Public Property FieldName() As String
            Get
                Return m_FieldName
            End Get
            Set(Value As String)
                m_FieldName = Value
            End Set
        End Property

        Public Property HeaderText() As String
            Get
                Return m_HeaderText
            End Get
            Set(Value As String)
                m_HeaderText = Value
            End Set
        End Property

        Public Property HeaderFont() As Font
            Get
                Return m_HeaderFont
            End Get
            Set(Value As Font)
                m_HeaderFont = Value
            End Set
        End Property

        Public Property DetailFont() As Font
            Get
                Return m_DetailFont
            End Get
            Set(Value As Font)
                m_DetailFont = Value
            End Set
        End Property

        Public Property HeaderBrush() As Brush
            Get
                Return m_HeaderBrush
            End Get
            Set(Value As Brush)
                m_HeaderBrush = Value
            End Set
        End Property

        Public Property DetailBrush() As Brush
            Get
                Return m_DetailBrush
            End Get
            Set(Value As Brush)
                m_DetailBrush = Value
            End Set
        End Property

        Public Property HeaderAlign() As StringAlignment
            Get
                Return m_HeaderAlign
            End Get
            Set(Value As StringAlignment)
                m_HeaderAlign = Value
            End Set
        End Property

        Public Property DetailAlign() As StringAlignment
            Get
                Return m_DetailAlign
            End Get
            Set(Value As StringAlignment)
                m_DetailAlign = Value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Report kinds accepted by AddReportType; OnPrintPage and SetupReport map each one to its
    ''' setup function.
    ''' </summary>
    Public Enum ReportTypes As Integer
        Hardware = 0
        DialPlan = 1
        AudioGroupNames = 2
        AudioGroupMems = 3
    End Enum

End Class
