' Fills and reads the controls of the time settings form. It builds a POSIX TZ string for each
' system time zone and puts them in a lookup combo. It pads an NTP server grid to three rows,
' loads the synch interval and NTP order choices, sets ranges and tooltips on the rate and gateway
' duration pickers, and builds the clock format table. InitializeClockInfo fills m_ClockInfo,
' which GetClockFormatInfo then searches, so it must run first. HasClockValues and
' HasGatewayValues read the m_Show flags and m_PropType, which are set elsewhere in the class.
' Each function logs exceptions with Trace and reports success as a Boolean instead of throwing,
' and each combo fill is wrapped in BeginUpdate/EndUpdate and ends by selecting the first entry.
Imports System.Text
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Collections.ObjectModel

Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Class frmTime
    Inherits System.Windows.Forms.Form

#Region "Private Member Variables"
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Builds one POSIX TZ string per system time zone and lists it under the zone's display name.
    ''' For example, a zone named "Eastern Standard Time"/"Eastern Daylight Time" at UTC-5, with a
    ''' one-hour shift from the second Sunday of March to the first Sunday of November at 02:00,
    ''' gives "EST5EDT,M3.2.0/02:00,M11.1.0/02:00". Returns False if any zone or the whole fill
    ''' failed. Failed zones are left out, but the rest still load.
    ''' </summary>
    Private Function FillPosixLookup() As Boolean
        FillPosixLookup = True
        Dim Error1 As Boolean
        Dim Message1 As String = String.Empty
        Try
            cboLookup.BeginUpdate()
            cboLookup.Items.Clear()
            ' This empty first entry is the one the outer Finally selects, so the combo starts
            ' with an empty value.
            cboLookup.Items.Add(New clsItemForStrList("", ""))

            ' Initialize strings
            Dim EndDateString, StartDateString As String
            Dim StartDate, EndDate As Date
            Dim CurrentDate As Date = Date.Now
            Dim DaylightUtcOffset As TimeSpan
            Dim UtcOffset As TimeSpan
            Dim DaylightUtcOffsetIsNeg As Boolean
            Dim DtDayLight As Date
            Dim DtStandard As Date
            Dim UtcHr As Integer
            'Clear current settings
            Dim sbPosixName As New StringBuilder(256)
            Dim sbPosixLookup As New StringBuilder(256)
            ' Matches single capital letters A to Z. Abbreviations are built from the capitals of
            ' the zone names, so "Eastern Standard Time" gives "EST", and lowercase or non-ASCII
            ' letters are dropped.
            Dim RX As New Regex("[A-Z]")
            Dim TF As DateTimeFormatInfo = CultureInfo.CurrentCulture.DateTimeFormat

            'Get LookUp tzTimeZone
            Dim AdjustRules() As TimeZoneInfo.AdjustmentRule
            Dim aRule As TimeZoneInfo.AdjustmentRule
            Dim TStart As TimeZoneInfo.TransitionTime
            Dim TEnd As TimeZoneInfo.TransitionTime
            Dim TZIList As ReadOnlyCollection(Of TimeZoneInfo) = TimeZoneInfo.GetSystemTimeZones()
            ' Each zone has its own Try, so one zone throwing only drops that zone. One such case
            ' is a fixed-date rule on February 29 in a non-leap year, which New Date rejects.
            For Each TZI As TimeZoneInfo In TZIList
                Try
                    ' Error1 and both builders are reset for every zone. The Finally below reads
                    ' Error1 to decide whether this zone is added.
                    Error1 = False
                    AdjustRules = Nothing

                    sbPosixName.Clear()
                    sbPosixLookup.Clear()
                    'Get the offset of the real time zone
                    UtcOffset = TZI.BaseUtcOffset

                    ' Build Posix standard value
                    For Each M As Match In RX.Matches(TZI.StandardName)
                        sbPosixName.Append(M.Value)
                    Next
                    ' A POSIX zone name needs at least three letters, so short results are padded
                    ' with X: a single capital Q becomes "QXX". Results longer than three letters
                    ' are kept whole.
                    While sbPosixName.Length < 3
                        sbPosixName.Append("X")
                    End While
                    sbPosixLookup.Append(sbPosixName)

                    'We invert the UtcOffset value to satisfy the POSIX standard
                    UtcHr = -UtcOffset.Hours

                    'Store the Hr shift
                    sbPosixLookup.Append(UtcHr)
                    'Is there a minute shift?
                    If UtcOffset.Minutes <> 0 Then
                        ' TimeSpan components carry the sign of the offset, so Math.Abs keeps the
                        ' minutes positive. UTC-3:30 has Hours -3 and Minutes -30 and is written
                        ' "3:30"; UTC+5:30 is written "-5:30".
                        sbPosixLookup.Append(String.Format(":{0:D2}", Math.Abs(UtcOffset.Minutes)))
                    End If

                    'Does this zone supports DST?
                    If TZI.SupportsDaylightSavingTime Then
                        'Get AdjustmentRules array
                        AdjustRules = TZI.GetAdjustmentRules()
                        'Should contain at least one object
                        If AdjustRules.Length > 0 Then
                            ' Only the first adjustment rule whose DateStart to DateEnd range
                            ' contains the current date and time is used. If no rule matches, the
                            ' zone keeps only its standard part and is listed without daylight
                            ' saving.
                            For Each aRule In AdjustRules
                                If CurrentDate.CompareTo(aRule.DateStart) >= 0 And CurrentDate.CompareTo(aRule.DateEnd) <= 0 Then
                                    'Get  name
                                    sbPosixName.Clear()
                                    For Each M As Match In RX.Matches(TZI.DaylightName)
                                        sbPosixName.Append(M.Value)
                                    Next
                                    While sbPosixName.Length < 3
                                        sbPosixName.Append("X")
                                    End While
                                    ' The daylight name goes straight after the standard offset. A
                                    ' one-hour delta is the POSIX default, so the daylight offset
                                    ' is written only for other deltas: a base of +10:30 with a
                                    ' 30-minute delta gives 11:00, written "-11".
                                    sbPosixLookup.Append(sbPosixName)


                                    'Is this a Daylight time shift 1 hour?
                                    If aRule.DaylightDelta.Hours = 1 And aRule.DaylightDelta.Minutes = 0 Then
                                        'Yes, skip the shift Hr
                                    Else
                                        'total TimeSpan
                                        DaylightUtcOffset = UtcOffset.Add(aRule.DaylightDelta)
                                        'We invert the UtcOffset.Hours value to satisfy the POSIX 
                                        'standard. 
                                        UtcHr = -DaylightUtcOffset.Hours
                                        'Store the Hr shift
                                        sbPosixLookup.Append(UtcHr)
                                        'Is there a minute shift?
                                        If DaylightUtcOffset.Minutes <> 0 Then
                                            ' Same sign handling as the standard minutes. A base
                                            ' of -3:30 with a two-hour delta gives -1:30, which is
                                            ' written "1:30".
                                            sbPosixLookup.Append(String.Format(":{0:D2}", Math.Abs(DaylightUtcOffset.Minutes)))
                                        End If
                                    End If

                                    'Test if TransitionTime is IsFixedDateRule 
                                    'http://referencesource.microsoft.com/#mscorlib/system/timezoneinfo.cs,00d4ce919aed02ab
                                    TStart = aRule.DaylightTransitionStart
                                    ' Both transitions come from the same rule, but only the start
                                    ' decides the format below. The end is therefore written in
                                    ' the same style as the start.
                                    TEnd = aRule.DaylightTransitionEnd

                                    If TStart.IsFixedDateRule Then 'True = Fixed Date Rule
                                        'No Week for Fixed dates
                                        DtDayLight = New Date(CurrentDate.Year, TStart.Month, TStart.Day)
                                        ' Fixed dates are placed in the current year. A February
                                        ' 29 date in a non-leap year makes New Date throw, and the
                                        ' inner Catch then drops this zone. For example, March 1
                                        ' at 02:00 in a non-leap year has DayOfYear 60 and is
                                        ' written ",59/02:00".
                                        DtStandard = New Date(CurrentDate.Year, TEnd.Month, TEnd.Day)
                                        ' Fixed dates are written as ",n/hh:mm", where n is this
                                        ' year's DayOfYear less one. The number can therefore shift between
                                        ' leap and non-leap years.
                                        StartDateString = String.Format(",{0}/{1:D2}:{2:D2}", DtDayLight.DayOfYear - 1, _
                                                                        TStart.TimeOfDay.Hour, TStart.TimeOfDay.Minute)
                                        EndDateString = String.Format(",{0}/{1:D2}:{2:D2}", DtStandard.DayOfYear - 1, TEnd.TimeOfDay.Hour, TEnd.TimeOfDay.Minute)
                                    Else
                                        ' Floating rules use the POSIX Mm.w.d form: the month is 1
                                        ' to 12 and the week is 1 to 5, where 5 means the last
                                        ' such weekday of the month. The weekday runs from 0
                                        ' (Sunday) to 6 (Saturday), which is the DayOfWeek value
                                        ' cast to Integer. The second Sunday of March at 02:00
                                        ' gives ",M3.2.0/02:00", and any seconds in TimeOfDay are
                                        ' dropped.
                                        StartDateString = String.Format(",M{0}.{1}.{2}/{3:D2}:{4:D2}", _
                                                                        TStart.Month, TStart.Week, _
                                                                        CInt(TStart.DayOfWeek), _
                                                                        TStart.TimeOfDay.Hour, TStart.TimeOfDay.Minute)
                                        EndDateString = String.Format(",M{0}.{1}.{2}/{3:D2}:{4:D2}", _
                                                                      TEnd.Month, TEnd.Week, _
                                                                      CInt(TEnd.DayOfWeek), TEnd.TimeOfDay.Hour, TEnd.TimeOfDay.Minute)
                                    End If

                                    'Append the daylight start start
                                    sbPosixLookup.Append(StartDateString)
                                    'Append the daylight start end
                                    sbPosixLookup.Append(EndDateString)
                                    ' Stops at the first matching rule, so a zone never gets two
                                    ' daylight sections.
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ' The zone is logged and left out. The loop goes on with the next zone, but
                    ' the function's result stays False.
                    FillPosixLookup = False
                    Error1 = True
                    Trace.WriteLine(ex.ToString)
                Finally
                    If Error1 = False Then
                        ' Adds the zone only when its string was built without error, pairing the
                        ' POSIX string with the zone's display name.
                        cboLookup.Items.Add(New clsItemForStrList(sbPosixLookup.ToString, TZI.DisplayName))
                    End If
                End Try
            Next
        Catch ex As Exception
            FillPosixLookup = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' An empty list here means the outer Try failed before the blank entry was added.
            ' Otherwise the blank entry is selected and the drop-down is widened to
            ' TIME_ZONE_WIDTH as scaled by m_Scaler.
            If cboLookup.Items.Count = 0 Then
                cboLookup.DropDownWidth = cboLookup.Width
            Else
                cboLookup.SelectedIndex = 0
                cboLookup.DropDownWidth = m_Scaler.ScaleWidthByCurrent(TIME_ZONE_WIDTH)
            End If
            ' EndUpdate sits in the Finally so the combo repaints even when building the list
            ' throws.
            cboLookup.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' Fill datagrid with first three servers
    ''' </summary>
    ''' <param name="ServerNames"></param>
    ''' <remarks></remarks>
    Private Function FillServersGrid(ByVal ServerNames As List(Of String)) As Boolean
        ' Leaves dgServers with exactly three rows unless an exception escapes: the first three
        ' non-blank names, followed by empty rows. For {"a", "", "b"} the rows are a, b and an
        ' empty row. Nothing or an empty list gives three empty rows, and names after the third
        ' usable one are ignored.
        FillServersGrid = True
        Try
            dgServers.Rows.Clear() ' clear any messages
            Dim row1 As DataGridViewRow
            Dim count1 As Integer
            If ServerNames IsNot Nothing Then

                For Each Server In ServerNames
                    ' Blank or whitespace-only names are skipped and do not count toward the three
                    ' rows.
                    If Not String.IsNullOrWhiteSpace(Server) Then
                        ' A row that fails to build is logged and skipped without being counted,
                        ' so a later name takes its slot.
                        Try
                            'Create new row
                            row1 = New DataGridViewRow
                            row1.CreateCells(dgServers)
                            'populate row
                            row1.Cells(colServer.Index).Value = Server
                            dgServers.Rows.Add(row1)
                            'increment counter, exit at top three entries
                            count1 += 1
                            If count1 >= 3 Then
                                Exit For
                            End If
                        Catch ex As Exception
                            Trace.WriteLine(ex.ToString)
                        End Try
                    End If
                Next
            End If
            'fill remainder of rows with servers
            While count1 < 3
                'Create new row
                row1 = New DataGridViewRow
                ' CreateCells builds the row's cells from dgServers' columns. The padding rows
                ' leave every cell empty, so the grid always shows three server slots.
                row1.CreateCells(dgServers)
                'add row
                dgServers.Rows.Add(row1)
                'increment loop variable
                count1 += 1
            End While
            'Prevent a selection from showing
            dgServers.ClearSelection()
        Catch ex As Exception
            FillServersGrid = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Lists synch intervals in hours, with the hour count as each item's value and singular text
    ''' only for 1. Returns True only if every item was added. The Finally selects the first entry,
    ''' one hour, whenever at least one item exists.
    ''' </summary>
    Private Function FillSynchInterval() As Boolean
        Try
            Dim hrCount As Integer
            Dim MsgStr As String
            Dim hrCountList() As Integer = {1, 2, 3, 4, 6, 8, 12}
            cboNTPSynchInt.BeginUpdate()
            cboNTPSynchInt.Items.Clear()
            'Every 1-4, 6, 8, 12 hours
            For Each hrCount In hrCountList
                If hrCount = 1 Then
                    MsgStr = String.Format("Every {0} Hour", hrCount)
                Else
                    MsgStr = String.Format("Every {0} Hours", hrCount)
                End If
                cboNTPSynchInt.Items.Add(New clsItemForList(hrCount, MsgStr))
            Next
            FillSynchInterval = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillSynchInterval = False
        Finally
            cboNTPSynchInt.EndUpdate()
            If cboNTPSynchInt.Items.Count > 0 Then
                cboNTPSynchInt.SelectedIndex = 0
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the Tag of the first checked list item as a ClockFormats value. It returns -1 when
    ''' no item is checked, or when converting the Tag throws, because that error is caught and
    ''' logged and result keeps -1.
    ''' </summary>
    Private Function GetActiveClockFormat() As ClockFormats
        Dim result As ClockFormats = -1
        Try
            For Each lvItem As ListViewItem In lvClockFormat.Items
                If lvItem.Checked Then
                    result = CType(lvItem.Tag, ClockFormats)
                    Exit For
                End If
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns the ItemVal of the selected clsItemForList as a ClockStyles value. With nothing
    ''' selected, or if the selected item is not a clsItemForList, the result is the enum's default
    ''' zero value.
    ''' </summary>
    Private Function GetActiveClockStyle() As DeviceEnums.ClockStyles
        Dim result As DeviceEnums.ClockStyles
        Try
            If (cboClockStyle.SelectedItem IsNot Nothing) Then
                result = CType(DirectCast(cboClockStyle.SelectedItem(), clsItemForList).ItemVal, DeviceEnums.ClockStyles)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Linear search of m_ClockInfo for the entry with the given format, where the first match
    ''' wins. Returns Nothing before InitializeClockInfo has run or when the format has no entry.
    ''' </summary>
    Private Function GetClockFormatInfo(ByVal ClockFormat As ClockFormats) As ClockFormatInfo
        Dim result As ClockFormatInfo = Nothing
        Try
            If m_ClockInfo Is Nothing = False Then
                For Each item In m_ClockInfo
                    If item.ClockFormat = ClockFormat Then
                        result = item
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' True when any of the clock color, clock format or 24-hour flags is set.
    ''' </summary>
    Private Function HasClockValues() As Boolean
        Try
            Return (m_ShowClockColor Or m_ShowClockFormat Or m_Show24Hour)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    Private Function HasGatewayValues() As Boolean
        Try
            ' Gateway intervals apply only when the property type is ClockGW.
            Return (m_PropType = PropTypes.ClockGW)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    Private Function InitializeClockInfo() As Boolean
        Try
            ' A new list replaces the old one, so calling this again does not duplicate entries.
            ' Each format maps to one style: Standard, Military, TwentyFour or Other,
            ' which also holds Blank and SingleDot. A format not added here makes
            ' GetClockFormatInfo return Nothing.
            m_ClockInfo = New List(Of ClockFormatInfo)

            ' info1 is only a reused variable. Each New creates a separate object, so pointing
            ' info1 at the next entry does not change the entries already in the list.
            Dim info1 As ClockFormatInfo

            ' Standard style: the 14 twelve-hour formats from here through Small12Sec.
            info1 = New ClockFormatInfo(ClockFormats.Large12PM)
            info1.ClockStyle = DeviceEnums.ClockStyles.Standard
            info1.Description = "Large 12hr HH:MM AM/PM"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Wide12PM)
            info1.ClockStyle = DeviceEnums.ClockStyles.Standard
            info1.Description = "Wide 12hr HH:MM AM/PM"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Wide12Sec)
            info1.ClockStyle = DeviceEnums.ClockStyles.Standard
            info1.Description = "Wide 12hr HH:MM:SS"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Split12MedSec)
            info1.ClockStyle = DeviceEnums.ClockStyles.Standard
            info1.Description = "Split 12hr w/Medium Secs"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Split12SecPM)
            info1.ClockStyle = DeviceEnums.ClockStyles.Standard
            info1.Description = "Split 12hr Secs/PM"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Split12PMDate)
            info1.ClockStyle = DeviceEnums.ClockStyles.Standard
            info1.Description = "Split 12hr PM/Date"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Split12SecPMDate)
            info1.ClockStyle = DeviceEnums.ClockStyles.Standard
            info1.Description = "Split 12hr Secs/PM/Date"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Multi12LongDateTime)
            info1.ClockStyle = DeviceEnums.ClockStyles.Standard
            info1.Description = "Multiline 12hr Long Date/Time"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Multi12TimeLongDate)
            info1.ClockStyle = DeviceEnums.ClockStyles.Standard
            info1.Description = "Multiline 12hr Time/Long Date"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Multi12ShortDateTime)
            info1.ClockStyle = DeviceEnums.ClockStyles.Standard
            info1.Description = "Multiline 12hr Short Date/Time"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Multi12TimeShortDate)
            info1.ClockStyle = DeviceEnums.ClockStyles.Standard
            info1.Description = "Multiline 12hr Time/Short Date"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Medium12Sec)
            info1.ClockStyle = DeviceEnums.ClockStyles.Standard
            info1.Description = "Medium 12hr HH:MM:SS"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Medium12PM)
            info1.ClockStyle = DeviceEnums.ClockStyles.Standard
            info1.Description = "Medium 12hr HH:MM AM/PM"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Small12Sec)
            info1.ClockStyle = DeviceEnums.ClockStyles.Standard
            info1.Description = "Small Line 12hr HH:MM:SS"
            m_ClockInfo.Add(info1)

            ' Military style: the 12 formats from here through SmallMilSec.
            info1 = New ClockFormatInfo(ClockFormats.LargeMil)
            info1.ClockStyle = DeviceEnums.ClockStyles.Military
            info1.Description = "Large Military HHMM"
            m_ClockInfo.Add(info1)


            info1 = New ClockFormatInfo(ClockFormats.WideMil)
            info1.ClockStyle = DeviceEnums.ClockStyles.Military
            info1.Description = "Wide Military HHMM"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.SplitMilMedSec)
            info1.ClockStyle = DeviceEnums.ClockStyles.Military
            info1.Description = "Split Military w/Medium Secs"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.SplitMilSmallSec)
            info1.ClockStyle = DeviceEnums.ClockStyles.Military
            info1.Description = "Split Military w/Small Secs"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.SplitMilSecDate)
            info1.ClockStyle = DeviceEnums.ClockStyles.Military
            info1.Description = "Split Military Secs/Date"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.MultiMilLongDateTime)
            info1.ClockStyle = DeviceEnums.ClockStyles.Military
            info1.Description = "Multiline Military Long Date/Time"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.MultiMilTimeLongDate)
            info1.ClockStyle = DeviceEnums.ClockStyles.Military
            info1.Description = "Multiline Military Time/Long Date"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.MultiMilShortDateTime)
            info1.ClockStyle = DeviceEnums.ClockStyles.Military
            info1.Description = "Multiline Military Short Date/Time"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.MultiMilTimeShortDate)
            info1.ClockStyle = DeviceEnums.ClockStyles.Military
            info1.Description = "Multiline Military Time/Short Date"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.MediumMilSec)
            info1.ClockStyle = DeviceEnums.ClockStyles.Military
            info1.Description = "Medium Military HHMM SS"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.MediumMil)
            info1.ClockStyle = DeviceEnums.ClockStyles.Military
            info1.Description = "Medium Military HHMM"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.SmallMilSec)
            info1.ClockStyle = DeviceEnums.ClockStyles.Military
            info1.Description = "Small Line Military HHMM SS"
            m_ClockInfo.Add(info1)

            ' TwentyFour style: the 8 formats from here through Multi24TimeShortDate.
            info1 = New ClockFormatInfo(ClockFormats.Large24)
            info1.ClockStyle = DeviceEnums.ClockStyles.TwentyFour
            info1.Description = "Large 24hr HH:MM"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Split24SecDate)
            info1.ClockStyle = DeviceEnums.ClockStyles.TwentyFour
            info1.Description = "Split 24hr Secs/Date"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Medium24)
            info1.ClockStyle = DeviceEnums.ClockStyles.TwentyFour
            info1.Description = "Medium 24hr HH:MM"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Medium24Sec)
            info1.ClockStyle = DeviceEnums.ClockStyles.TwentyFour
            info1.Description = "Medium 24hr HH:MM:SS"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Multi24LongDateTime)
            info1.ClockStyle = DeviceEnums.ClockStyles.TwentyFour
            info1.Description = "Multiline 24hr Long Date/Time"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Multi24TimeLongDate)
            info1.ClockStyle = DeviceEnums.ClockStyles.TwentyFour
            info1.Description = "Multiline 24hr Time/Long Date"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Multi24ShortDateTime)
            info1.ClockStyle = DeviceEnums.ClockStyles.TwentyFour
            info1.Description = "Multiline 24hr Short Date/Time"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Multi24TimeShortDate)
            info1.ClockStyle = DeviceEnums.ClockStyles.TwentyFour
            info1.Description = "Multiline 24hr Time/Short Date"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.DateOnly)
            info1.ClockStyle = DeviceEnums.ClockStyles.Other
            info1.Description = "Date Only"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.Blank)
            info1.ClockStyle = DeviceEnums.ClockStyles.Other
            info1.Description = "Total Blank Screen"
            m_ClockInfo.Add(info1)

            info1 = New ClockFormatInfo(ClockFormats.SingleDot)
            info1.ClockStyle = DeviceEnums.ClockStyles.Other
            info1.Description = "Single Dot on Left"
            m_ClockInfo.Add(info1)

            InitializeClockInfo = True
        Catch ex As Exception
            ' If an entry throws, m_ClockInfo keeps the entries added before it and the function
            ' returns False.
            Trace.WriteLine(ex.ToString)
            InitializeClockInfo = False
        End Try
    End Function

    ''' <summary>
    ''' Sets both gateway interval pickers to the range 1 to 3600 and shows the maximum as a tooltip
    ''' on each picker and its label. The two setups have separate Try blocks, so a failure in the
    ''' BCD picker does not stop the RS485 one, and either failure makes the result False.
    ''' </summary>
    Private Function InitializeGatewayControls() As Boolean
        InitializeGatewayControls = True
        Dim err As Exception = Nothing
        Dim toolT As String
        Try
            dpBCDInterval.MinValue = 1
            dpBCDInterval.MaxValue = 3600
            ' The tooltip text is read from the picker after MaxValue is set, so it describes the
            ' new maximum.
            toolT = "Max value is " & dpBCDInterval.MaxDurationString
            dpBCDInterval.SetAllToolTips(ToolTip1, toolT)
            ToolTip1.SetToolTip(lblBCDInterval, toolT)
        Catch err
            InitializeGatewayControls = False
            Trace.WriteLine(err.ToString)
        End Try

        Try
            dpRS485Interval.MinValue = 1
            dpRS485Interval.MaxValue = 3600
            ' Same order as the BCD picker: the range first, then the tooltip text read back from
            ' the picker.
            toolT = "Max value is " & dpRS485Interval.MaxDurationString
            dpRS485Interval.SetAllToolTips(ToolTip1, toolT)
            ToolTip1.SetToolTip(lblRS485Interval, toolT)
        Catch err2 As Exception
            InitializeGatewayControls = False
            Trace.WriteLine(err2.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Each item's value equals its list index, 0 to 3, so the default chosen in the Finally is
    ''' index 0, "DHCP Only". The result is True unless adding the items throws.
    ''' </summary>
    Private Function InitializeNtpOrder() As Boolean
        Try
            InitializeNtpOrder = True
            cboNtpOrder.BeginUpdate()
            cboNtpOrder.Items.Clear()
            cboNtpOrder.Items.Add(New clsItemForList(0, "DHCP Only"))
            cboNtpOrder.Items.Add(New clsItemForList(1, "Static Only"))
            cboNtpOrder.Items.Add(New clsItemForList(2, "DHCP First"))
            cboNtpOrder.Items.Add(New clsItemForList(3, "Static First"))
        Catch ex As Exception
            InitializeNtpOrder = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboNtpOrder.EndUpdate()
            If cboNtpOrder.Items.Count > 0 Then
                cboNtpOrder.SelectedIndex = 0
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sets the NTP rate picker to the range 30 to 86400 and the NTP error rate picker to 10 to
    ''' 86400, with the maximum as a tooltip on each picker and its label. As with the gateway
    ''' pickers, each setup has its own Try so one failure does not skip the other, and any failure
    ''' returns False.
    ''' </summary>
    Private Function InitializeRateControls() As Boolean
        InitializeRateControls = True
        Dim err As Exception = Nothing
        Dim toolT As String
        'Get the Update/refresh rate per second settings.
        Try
            dpNTPRate.MinValue = 30
            dpNTPRate.MaxValue = 86400
            toolT = "Max value is " & dpNTPRate.MaxDurationString
            dpNTPRate.SetAllToolTips(ToolTip1, toolT)
            ToolTip1.SetToolTip(lblNTPRate, toolT)
        Catch err
            InitializeRateControls = False
            Trace.WriteLine(err.ToString)
        End Try

        Try
            dpNTPErrorRate.MinValue = 10
            dpNTPErrorRate.MaxValue = 86400
            ' The maximum text is read after MaxValue is assigned, so the tooltip matches the
            ' range just set.
            toolT = "Max value is " & dpNTPErrorRate.MaxDurationString
            dpNTPErrorRate.SetAllToolTips(ToolTip1, toolT)
            ToolTip1.SetToolTip(lblNTPErrorRate, toolT)
        Catch err2 As Exception
            InitializeRateControls = False
            Trace.WriteLine(err2.ToString)
        End Try

    End Function
#End Region

End Class
