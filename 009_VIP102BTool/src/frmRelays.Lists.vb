' Code-behind for the relay settings form: it fills the form's lists and combo boxes, checks typed
' input and keeps paired controls consistent. InitializeControls fills the fixed lists once. The
' Fill*List methods rebuild the lists that depend on data only when asked through their RedoList
' flag, reading the device type, features and MAC from shared form fields. The shared
' m_IgnoreClicks flag marks changes made by the code itself, so the change handlers neither flag
' edits nor re-run the priority check. ApplyChanges hands saving to SaveData and shows an error
' only when nothing was saved.
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Partial Friend Class frmRelays
    Inherits System.Windows.Forms.Form

    Private Sub txtMonMins_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
txtMonMins.TextChanged
        ' Keeps monitor minutes in 0-59, carrying any overflow into the hours box; entries of
        ' 60-99 are possible because InitializeControls limits the box to two characters.
        Dim CurVal As String
        Dim IntVal As Integer
        Try
            ' Changes made while m_IgnoreClicks is set, such as loading values, do not mark the
            ' form as changed.
            If (m_IgnoreClicks = False) Then SetChangedState(True)

            ' Once hours reach the MAX_MON_HOURS cap, minutes are forced to 0 so the total cannot
            ' pass the cap.
            If Val(txtMonHours.Text) >= MAX_MON_HOURS Then
                txtMonMins.Text = "0"
                Exit Sub
            End If

            CurVal = txtMonMins.Text
            ' An empty box is left empty so the user can clear it and type a new value.
            If Len(CurVal) <= 0 Then Exit Sub
            If (AllDigits(CurVal) = False) Then
                ' Setting Text here fires this handler again, but "0" passes every check, so the
                ' second call ends without further change.
                txtMonMins.Text = "0"
                Exit Sub
            End If
            IntVal = CInt(Val(CurVal))
            If IntVal > 59 Then
                ' Writing the hours box fires its own change handler, so the carried hour is
                ' checked against the cap there.
                IntVal = (IntVal Mod MAX_BLINK_SECS)
                txtMonMins.Text = CStr(IntVal)
                txtMonHours.Text = CStr(Val(txtMonHours.Text) + 1)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub txtMonSecs_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
txtMonSecs.TextChanged
        ' Works like the minutes handler one unit down: overflow above 59 seconds carries into the
        ' minutes box.
        Dim CurVal As String
        Dim IntVal As Integer
        Try
            If (m_IgnoreClicks = False) Then SetChangedState(True)

            If Val(txtMonHours.Text) >= MAX_MON_HOURS Then
                txtMonSecs.Text = "0"
                Exit Sub
            End If

            CurVal = txtMonSecs.Text
            If Len(CurVal) <= 0 Then Exit Sub
            If AllDigits(CurVal) = False Then
                txtMonSecs.Text = "0"
                Exit Sub
            End If
            IntVal = CInt(Val(CurVal))
            If IntVal > 59 Then
                IntVal = (IntVal Mod MAX_BLINK_SECS)
                txtMonSecs.Text = CStr(IntVal)
                ' Setting the minutes text fires txtMonMins_TextChanged, so one seconds overflow
                ' can carry on through minutes into hours.
                txtMonMins.Text = CStr(Val(txtMonMins.Text) + 1)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub txtSuperIP_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtSuperIP.KeyPress
        Try
            ' Allow_IPDigits_Only sets the key code to 0 for characters it rejects; a 0 code marks
            ' the keystroke as handled so it never reaches the box.
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_IPDigits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' If the check throws, the key is swallowed rather than let through unchecked.
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' Adds one row to the supervision list view: the description in column 0 and the IP in column
    ''' 1. Returns False if adding fails.
    ''' </summary>
    Private Function AddSuperviseItem(ByVal DevDesc As String, ByVal IPAddr As String, ByVal IsChecked As Boolean, ByVal EnsureVisible As Boolean) As Boolean
        Dim newListItem As ListViewItem
        Dim bIsNew As Boolean
        Try
            ' A device with no description is listed as "Unknown", drawn in CONF_COLOR and tagged
            ' 1; named devices are tagged 0.
            If Len(DevDesc) = 0 Then
                DevDesc = "Unknown"
                bIsNew = True
            End If

            newListItem = New ListViewItem(DevDesc)
            ' Needed so the ForeColor set on sub-item 0 takes effect instead of the row's style.
            newListItem.UseItemStyleForSubItems = False
            newListItem.SubItems.Add(IPAddr)
            'Mimic the IP As Sequence that the sorter will build to use for sort compare
            'that way, we won't force the rebuild Each Sort when checking For IP As sequence compare
            newListItem.SubItems(1).Tag = DeviceSupport.BuildIPSeq(IPAddr)
            newListItem.Checked = IsChecked
            If bIsNew Then
                newListItem.SubItems(0).ForeColor = CONF_COLOR
                newListItem.Tag = 1
            Else
                newListItem.Tag = CObj(0)
            End If

            lvSuper.Items.Add(newListItem)
            If EnsureVisible Then
                newListItem.EnsureVisible()
            End If
            AddSuperviseItem = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            AddSuperviseItem = False
        End Try
    End Function

    ''' <summary>
    ''' With one channel or fewer, the channel selector is hidden and both standard panels move up
    ''' to the top to fill its space; with more, they return to the saved m_OrigPanelStndTop.
    ''' </summary>
    Private Sub AdjustChannelsCombo(ByVal NumChannels As Integer)
        Try
            If NumChannels > 1 Then
                lblChannel.Visible = True
                cboChannel.Visible = True
                PanelStndDTMF.Top = m_OrigPanelStndTop
                PanelStndPriority.Top = m_OrigPanelStndTop
            Else
                lblChannel.Visible = False
                cboChannel.Visible = False
                PanelStndDTMF.Top = 0
                PanelStndPriority.Top = 0
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Function ApplyChanges() As Boolean
        Dim RetVal As Boolean
        Dim SaveDone As Boolean
        Try
            ' SaveData reports through SaveDone separately from its return value; the message
            ' appears only when both are False, so a False result with SaveDone True shows nothing
            ' here.
            RetVal = SaveData(SaveDone)
            If (RetVal = False) And (SaveDone = False) Then
                MsgBox("The data for the current relay could not be saved.", MsgBoxStyle.Exclamation, "Data Error")
            End If

            ApplyChanges = RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' On an exception the result is whatever SaveData returned before the failure, or
            ' False if it never returned.
            ApplyChanges = RetVal
        End Try
    End Function

    ''' <summary>
    ''' Keeps min priority at or below max priority by moving the other combo. CalledFromMin tells
    ''' which side the user changed. Example: min raised to 40 while max is 30, so max becomes 40;
    ''' lowering max to 10 while min is 20 makes min 10.
    ''' </summary>
    Private Sub EnforcePriority(CalledFromMin As Boolean)
        Try
            If m_IgnoreClicks Then
                Return
            End If

            Dim MinSel As Integer = cboMinPriority.SelectedIndex
            Dim MaxSel As Integer = cboMaxPriority.SelectedIndex
            If MinSel < 0 Or MaxSel < 0 Then
                ' If either combo has no selection there is nothing to compare.
                Return
            End If

            If MinSel > MaxSel Then
                Try
                    ' The flag is raised so the programmatic selection below is neither counted as
                    ' a user change nor checked again by this method; Finally always clears it.
                    m_IgnoreClicks = True
                    If CalledFromMin Then
                        cboMaxPriority.SelectedIndex = MinSel
                    Else
                        cboMinPriority.SelectedIndex = MaxSel
                    End If

                Catch ex As Exception
                Finally
                    m_IgnoreClicks = False
                End Try
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Function FillClockTypeList(ByVal RedoList As Boolean) As Boolean
        Dim RetVal As Boolean = True
        Dim strName As String

        Dim eCT As DeviceEnums.RelayClockTypes
        Dim lstCT As List(Of DeviceEnums.RelayClockTypes)

        ' When no rebuild is asked for, the combo and its selection are left untouched.
        If Not RedoList Then Return RetVal

        Try
            cboClockType.BeginUpdate()
            cboClockType.Items.Clear()

            ' Only the clock types reported for this device type and version are listed; each
            ' becomes a clsItemForList pairing the enum value with its display text.
            lstCT = DEVINFO.GetRelayClockTypes(m_DevType, m_VersObj)
            If lstCT IsNot Nothing Then
                For Each eCT In lstCT
                    Select Case eCT
                        Case DeviceEnums.RelayClockTypes.Clock1
                            strName = "1 - Synch-Wired 12hr"

                        Case DeviceEnums.RelayClockTypes.Clock1Gen
                            strName = "1 - Synch-Wired 12hr Generator"

                        Case DeviceEnums.RelayClockTypes.Clock2
                            strName = "2 - Synch-Wired 24hr"

                        Case DeviceEnums.RelayClockTypes.Clock2Gen
                            strName = "2 - Synch-Wired 24hr Generator"

                        Case DeviceEnums.RelayClockTypes.Clock23
                            strName = "23 - Digital 12 Hr"

                        Case DeviceEnums.RelayClockTypes.Clock24
                            strName = "24 - Digital 24 Hr"

                        Case DeviceEnums.RelayClockTypes.Clock4K1
                            strName = "4 - 59th Minute K1"

                        Case DeviceEnums.RelayClockTypes.Clock4K2
                            strName = "4 - 59th Minute K2"

                        Case DeviceEnums.RelayClockTypes.Clock9_27m
                            strName = "9 - National Time 12hr 27m"

                        Case DeviceEnums.RelayClockTypes.Clock9_25m24s
                            strName = "9 - National Time 12hr 25m24s"

                        Case DeviceEnums.RelayClockTypes.Clock13K1
                            strName = "13 - Cincinnati D6 Impulse 12hr K1"

                        Case DeviceEnums.RelayClockTypes.Clock13K2
                            strName = "13 - Cincinnati D6 Impulse 12hr K2"

                        Case DeviceEnums.RelayClockTypes.Clock14K1
                            strName = "14 - Cincinnati D3 Impulse 59th K1"

                        Case DeviceEnums.RelayClockTypes.Clock14K2
                            strName = "14 - Cincinnati D3 Impulse 59th K2"

                        Case DeviceEnums.RelayClockTypes.Clock58Min1
                            strName = "58th Minute 1"

                        Case DeviceEnums.RelayClockTypes.Clock58Min2
                            strName = "58th Minute 2"

                        Case DeviceEnums.RelayClockTypes.Clock58Min3
                            strName = "58th Minute 3"

                        Case DeviceEnums.RelayClockTypes.Clock58Min4
                            strName = "58th Minute 4"

                        Case DeviceEnums.RelayClockTypes.ClockNTR1
                            strName = "National Time & Rauland 1"

                        Case DeviceEnums.RelayClockTypes.ClockNTR2
                            strName = "National Time & Rauland 2"

                        Case DeviceEnums.RelayClockTypes.ClockOADP
                            strName = "Once-A-Day Pulse"

                        Case DeviceEnums.RelayClockTypes.ClockRauDig
                            strName = "Rauland Digital"

                        Case DeviceEnums.RelayClockTypes.ClockCustom
                            strName = "External Nortavio Control"

                        Case Else
                            ' Enum values without a display name are skipped by the blank check
                            ' below.
                            strName = String.Empty
                    End Select
                    If String.IsNullOrWhiteSpace(strName) = False Then
                        cboClockType.Items.Add(New clsItemForList(CInt(eCT), strName))
                    End If
                Next
            End If

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' Runs even after an error, so the combo still gets its first-item selection from
            ' whatever was added.
            SelectFirstClockType()
            cboClockType.EndUpdate()
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Fills the combo with every integer from MinValue to MaxValue and selects the first. A combo
    ''' that already holds exactly that range is left alone so its selection survives.
    ''' </summary>
    Private Function FillComboBox(ByRef cbo As ComboBox, ByVal MinValue As Integer, ByVal MaxValue As Integer) As Boolean
        Dim RetVal As Boolean
        Dim NeedFill As Boolean
        Try
            RetVal = True
            NeedFill = True

            Dim ctr As Integer
            Dim CurCount As Integer = cbo.Items.Count
            Dim ExpectedCount As Integer = ((MaxValue - MinValue) + 1)
            ' Only the count and the two end items are compared. Example: MinValue 1 and MaxValue
            ' 10 give an expected count of 10, with "1" first and "10" last.
            If (CurCount > 0) AndAlso (ExpectedCount = CurCount) AndAlso (Val(cbo.Items(0).ToString) = MinValue) AndAlso (Val(cbo.Items(CurCount - 1).ToString) = MaxValue) Then
                NeedFill = False
            End If

            If NeedFill Then
                cbo.BeginUpdate()
                cbo.Items.Clear()
                For ctr = MinValue To MaxValue
                    cbo.Items.Add(CObj(ctr))
                Next
                cbo.SelectedIndex = 0
            End If

            FillComboBox = RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillComboBox = False
        Finally
            ' EndUpdate is paired with the BeginUpdate that ran only when a refill was needed.
            If NeedFill Then
                cbo.EndUpdate()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds the follow-relay combo: a fixed "Off" entry first, then every mapped relay with a
    ''' dial code except this form's own relay.
    ''' </summary>
    Private Function FillFollowList(ByVal RedoList As Boolean) As Boolean
        Dim NextMac As String
        Dim NextIndex As Integer
        Dim NextDial As String
        Dim strExclude As String = ""
        Dim CurChan As dbChannel = Nothing
        Dim NextRelay As dbCodeMap
        Dim lstAll As List(Of dbCodeMap) = Nothing

        Try
            FillFollowList = True
            If RedoList = False Then Exit Function
            ' The missing-follow marker is reset to -1 at the start of each rebuild.
            m_MissingFollow = -1

            cboFollowRelay.Items.Clear()
            cboFollowRelay.BeginUpdate()

            'First item will be off...
            NextRelay = New dbCodeMap
            NextRelay.IsEmtpyItem = True
            NextRelay.DialCode = "OFF"
            NextRelay.Description = "Off"
            cboFollowRelay.Items.Add(NextRelay)

            ' On a read failure or an empty result the method leaves early with only "Off" in the
            ' list; Finally still ends the update.
            If dbAccess.Relays848_GetAllForMap(False, lstAll) = False Then
                'Error reading database
                FillFollowList = False
                Exit Function
            ElseIf lstAll.Count <= 0 Then
                'No channels or relays...
                Exit Function
            End If

            'We don't want to add ourselves...
            If dbAccess.Channels_GetItem(CurChan, m_MacNum, 0) AndAlso (CurChan IsNot Nothing) Then
                'Better be (not necessarily)...
                strExclude = CurChan.DialCode
            End If

            For Each NextRelay In lstAll
                NextMac = NextRelay.MacNum
                NextIndex = NextRelay.Index
                NextDial = NextRelay.DialCode
                'What we really don't want to allow is to add a relay whose dialcode is our channel dialcode...
                If (Len(NextDial) > 0) Then
                    ' An entry is dropped if it has this MAC and relay number, or this channel's
                    ' dial code and relay number. Example: a relay on another MAC with index
                    ' m_RelayNum and dial code strExclude fails the second test and is left out.
                    If (NextMac <> m_MacNum) Or (NextIndex <> m_RelayNum) Then
                        If (NextDial <> strExclude) Or (NextIndex <> m_RelayNum) Then
                            cboFollowRelay.Items.Add(NextRelay)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillFollowList = False
        Finally
            ' The method returns before BeginUpdate when RedoList is False, so EndUpdate runs only
            ' on a rebuild.
            If RedoList Then
                cboFollowRelay.EndUpdate()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Both priority combos get the same 100 entries, 0 through 99, so a selected index equals its
    ''' priority value.
    ''' </summary>
    Private Function FillPriorityLists() As Boolean
        Try
            Dim ctr As Integer
            cboMinPriority.BeginUpdate()
            cboMaxPriority.BeginUpdate()
            cboMinPriority.Items.Clear()
            cboMaxPriority.Items.Clear()
            For ctr = 0 To 99
                cboMinPriority.Items.Add(CObj(ctr))
                cboMaxPriority.Items.Add(CObj(ctr))
            Next

            FillPriorityLists = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillPriorityLists = False
        Finally
            cboMinPriority.EndUpdate()
            cboMaxPriority.EndUpdate()
            ' Resets the selections to the widest range, 0 to 99, even after an error.
            InitMinPriority()
            InitMaxPriority()
        End Try
    End Function

    ''' <summary>
    ''' Lists the relay functions that the device type and feature set allow, described in the
    ''' current relay style; functions with an empty description are left out. A Nothing list adds
    ''' nothing and still returns True.
    ''' </summary>
    Private Function FillRelayFuncsList(ByRef cboFunction As System.Windows.Forms.ComboBox, ByVal RedoList As Boolean) As Boolean
        Dim ctr As Integer
        Dim NextDesc As String

        Try
            FillRelayFuncsList = True
            If RedoList = False Then Exit Function
            cboFunction.Items.Clear()

            Dim lstFunc As List(Of Integer) = DeviceInfo.GetRelayFunctions(m_DevType, m_FeatSet)
            Dim iMax As Integer = If(lstFunc Is Nothing, 0, lstFunc.Count)
            If iMax > 0 Then
                For ctr = 0 To iMax - 1
                    NextDesc = DeviceInfo.GetRelayFunctionDesc(m_RelayStyle, lstFunc.Item(ctr))
                    If NextDesc.Length > 0 Then
                        cboFunction.Items.Add(New clsItemForList(lstFunc.Item(ctr), NextDesc))
                    End If
                Next
            End If

        Catch ex As Exception
            FillRelayFuncsList = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    Private Function FillRelayTone() As Boolean
        Try
            Dim ctr As Integer

            cboRelayTone.Items.Clear()
            ' Gives 12 tone entries in order: "#", "*", then "0" to "9". The "#" entry is selected
            ' by default.
            cboRelayTone.Items.Add(New clsItemForStrList("#", "#"))
            cboRelayTone.Items.Add(New clsItemForStrList("*", "*"))
            For ctr = 0 To 9
                cboRelayTone.Items.Add(New clsItemForStrList(CStr(ctr), CStr(ctr)))
            Next

            cboRelayTone.SelectedIndex = 0
            FillRelayTone = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillRelayTone = False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the supervision list when asked, when it is empty, or when an earlier fill left an
    ''' IP out. Otherwise the current rows and checks are kept.
    ''' </summary>
    Private Function FillSuperviseList(ByVal RedoList As Boolean) As Boolean
        Dim bHostPageNums As Boolean
        Dim strIPAddr As String
        Dim strDevDesc As String
        Dim lstBoxes As List(Of dbBoxBasic) = Nothing
        Dim BoxItem As dbBoxBasic
        Dim hsAdd As HashSet(Of String)
        Dim strAdd As String

        Try
            FillSuperviseList = True
            If RedoList Then
                bHostPageNums = True
            Else
                If (lvSuper.Items.Count = 0) Or m_AnyMissingSuper Then bHostPageNums = True
            End If

            If bHostPageNums Then
                lvSuper.BeginUpdate()
                ' The sorter is removed before adding so rows are not re-sorted on each Add;
                ' SortListView sorts once at the end.
                lvSuper.ListViewItemSorter = Nothing
                lvSuper.Items.Clear()
                m_AnyMissingSuper = False

                ' Starts from the ADD_SUPER_IPS addresses. Each one found among the loaded devices
                ' is removed, so only addresses with no device record are left to add.
                hsAdd = ADD_SUPER_IPS.ToHashSet
                If dbAccess.Boxes_GetLoadedIPRecs(True, VoipDeviceInfo.DeviceEnums.DevConditionTypes.AnyDevice, lstBoxes) = False Then
                    FillSuperviseList = False
                ElseIf lstBoxes.Count > 0 Then
                    For Each BoxItem In lstBoxes
                        ' Only device types that can be supervised are listed, and this form's own
                        ' device is left out.
                        If DEVINFO.Item(BoxItem.DevType).CanBeSupervised AndAlso BoxItem.MacNum <> m_MacNum Then
                            strDevDesc = BoxItem.ToString
                            strIPAddr = BoxItem.IPAddr
                            If AddSuperviseItem(strDevDesc, strIPAddr, False, False) = False Then
                                ' A failed add leaves the IP in hsAdd, so the loop below tries it
                                ' again as an "Unknown" entry.
                                FillSuperviseList = False
                            Else
                                'If it was succesfully added, then we'll remove from the NortavioAdds list if it is in it...
                                If hsAdd.Count > 0 Then
                                    hsAdd.Remove(strIPAddr)
                                End If
                            End If
                        End If
                    Next
                End If

                'Add missing items...
                If hsAdd.Count > 0 Then
                    For Each strAdd In hsAdd
                        ' An empty description makes AddSuperviseItem list the address as
                        ' "Unknown" in CONF_COLOR with tag 1.
                        If AddSuperviseItem("", strAdd, False, False) = False Then
                            FillSuperviseList = False
                        End If
                    Next
                End If

                ' A width of -2 tells the ListView to size the column to fit its header.
                lvSuper.Columns(1).Width = -2
                ListSorter.SortListView(lvSuper)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillSuperviseList = False
        Finally
            If bHostPageNums Then
                lvSuper.EndUpdate()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the device has main supervision, supervision is enabled for this MAC,
    ''' and at least one item is set. In every other case, and on error, the function's default
    ''' False is returned.
    ''' </summary>
    Private Function GetDevSuperActive() As Boolean
        Try
            If (m_HasDevSuperMain = True) Then
                If dbAccess.DevSuperProps_GetEnabled(m_MacNum) Then
                    If (dbAccess.DevSuperItems_GetNumItems(m_MacNum) > 0) Then
                        GetDevSuperActive = True
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    Private Function GetMaxPriority() As Integer
        If cboMaxPriority.SelectedItem IsNot Nothing Then
            GetMaxPriority = CInt(cboMaxPriority.SelectedItem)
        Else
            ' With no selection the maximum falls back to 99, the top of the list.
            GetMaxPriority = 99
        End If
    End Function

    Private Function GetMinPriority() As Integer
        If cboMinPriority.SelectedItem IsNot Nothing Then
            GetMinPriority = CInt(cboMinPriority.SelectedItem)
        Else
            ' With no selection the minimum falls back to 0, the bottom of the list.
            GetMinPriority = 0
        End If
    End Function

    ''' <summary>
    ''' Fills the fixed lists, sets field lengths and tooltips; data-dependent lists are filled by
    ''' the Fill* methods.
    ''' </summary>
    Private Sub InitializeControls()
        Try
            ToolTip1.InitialDelay = 100
            ToolTip1.AutoPopDelay = 15000

            cmSuper.RenderMode = GetRenderMode()

            FillPriorityLists()
            FillRelayTone()

            cboDefState.Items.Clear()
            cboDefState.Items.Add(New clsItemForStrList("OPEN", "Open"))
            cboDefState.Items.Add(New clsItemForStrList("CLOSED", "Closed"))
            cboDefState.Items.Add(New clsItemForStrList("OPEN_DISABLED", "Open / Disabled"))
            cboDefState.Items.Add(New clsItemForStrList("CLOSED_DISABLED", "Closed / Disabled"))
            cboDefState.SelectedIndex = 0

            cboBlinkOn.Items.Clear()
            cboBlinkOn.Items.Add(New clsItemForStrList("CLOSED", "Closed"))
            cboBlinkOn.Items.Add(New clsItemForStrList("OPEN", "Open"))
            cboBlinkOn.SelectedIndex = 0

            Dim ctr As Integer
            cboFailThreshold.Items.Clear()
            ' The fail threshold offers 2 to 10, with 2 selected by default.
            For ctr = 2 To 10
                cboFailThreshold.Items.Add(CObj(ctr))
            Next
            cboFailThreshold.SelectedIndex = 0

            lblMaxMonitor.Text = "( " & CStr(MAX_MON_HOURS) & " hours max )"
            txt848Name.MaxLength = 30
            txtHybridName.MaxLength = 30

            ' Two-character limits keep the time fields at 99 or below; the change handlers carry
            ' values over 59 upward.
            txtMonHours.MaxLength = 2
            txtMonMins.MaxLength = 2
            txtMonSecs.MaxLength = 2
            txtBlinkSecs.MaxLength = 2
            ' The notify delay box holds as many characters as RELAY_NOTIFY_DELAY_MAX has digits.
            txtNotifyDelay.MaxLength = CStr(RELAY_NOTIFY_DELAY_MAX).Length
            dpPulseDuration.MinValue = 0
            dpPulseDuration.MaxValue = 86400

            cboMonMS.Items.Clear()
            cboMonMS.Items.Add(CObj(0))
            ' The stepped loop adds 250, 500 and 750, because 1000 passes the 999 limit. After the
            ' 0 entry the list holds four values.
            For ctr = 250 To 999 Step 250
                cboMonMS.Items.Add(CObj(ctr))
            Next
            cboMonMS.SelectedIndex = 0

            cboBlinkMS.Items.Clear()
            cboBlinkMS.Items.Add(CObj(0))
            For ctr = 250 To 999 Step 250
                cboBlinkMS.Items.Add(CObj(ctr))
            Next
            cboBlinkMS.SelectedIndex = 0

            Dim strTipTxt As String = "When Relay is Activated by a SIP Phone, it remains Activated for this duration."
            ToolTip1.SetToolTip(CType(lblSIPActiveTime, Control), strTipTxt)
            ToolTip1.SetToolTip(CType(cboSIPActiveTime, Control), strTipTxt)

            strTipTxt = "When Relay is Activated by a VIP Phone, it remains Activated for this duration."
            ToolTip1.SetToolTip(CType(lblVPHActiveTime, Control), strTipTxt)
            ToolTip1.SetToolTip(CType(cboVPHActiveTime, Control), strTipTxt)

            strTipTxt = "When Relay is Activated by an Input, it remains Activated for this duration."
            ToolTip1.SetToolTip(CType(lblBaseActiveTime, Control), strTipTxt)
            ToolTip1.SetToolTip(CType(cboBaseActiveTime, Control), strTipTxt)

            strTipTxt = "Transfer legacy settings to the Supervision tab."
            ToolTip1.SetToolTip(CType(cmdSuperTransfer, Control), strTipTxt)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub InitMinPriority()
        Try
            If cboMinPriority.Items.Count > 0 Then
                cboMinPriority.SelectedIndex = 0
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub InitMaxPriority()
        Try
            If cboMaxPriority.Items.Count > 0 Then
                ' Selects the last entry, which is 99 after FillPriorityLists.
                cboMaxPriority.SelectedIndex = cboMaxPriority.Items.Count - 1
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
