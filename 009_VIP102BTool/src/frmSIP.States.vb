' These methods bring the SIP form's controls in line with its checkboxes, lists and m_ flags by
' setting enabled state, visibility, colours, positions, labels and tab layout.
' SetAvailableServerOptions decides from the primary server name whether SIP is active, styles the
' backup server rows and the Register and DNS SRV boxes, and then calls SetGroupWarnState, which
' reads chkRegister.Enabled. SetNumTabs finishes with SetTabPageSize, SetNumExtensions hands the
' selection buttons to SetExtSelectedButtons, and SetStorePlayState hands the play count to
' SetPlayCountState. Each method catches its own exceptions, writes them to Trace, and returns
' False or nothing, so a failure never reaches the caller.
#Region "Imports"

Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports Nortavio.Common

#End Region 'Imports

Partial Friend Class frmSIP
    Inherits System.Windows.Forms.Form

#Region "Controls"

#End Region 'Controls

#Region "Members"

#End Region 'Members

#Region "Private Methods"

    Private Sub SetAvailableServerOptions()

        Dim ignore As Boolean
        Dim PrimaryName As String = ""
        Dim PrimaryRow As DataGridViewRow = Nothing
        Dim Row As DataGridViewRow

        Try

            ' The previous m_IgnoreClicks value is saved and restored in Finally rather than reset
            ' to False, so a call made while it is already raised leaves it raised.
            ignore = m_IgnoreClicks
            m_IgnoreClicks = True

            If dgServers.Rows.Count > 0 Then

                PrimaryRow = GetPrimaryServerRow()

                If PrimaryRow IsNot Nothing Then
                    ' The trimmed name of the primary server row decides everything below; if
                    ' there is no primary row, the name stays empty and SIP is treated as
                    ' disabled.
                    PrimaryName = Trim(CStr(PrimaryRow.Cells.Item(colServer.Index).Value))
                End If

                If String.IsNullOrWhiteSpace(PrimaryName) Then

                    ' With no primary server, the grid selection is cleared and both checkboxes
                    ' are unchecked before the row loop, so the loop's chkDNSSrv test sees them
                    ' unchecked.
                    dgServers.CurrentCell = Nothing

                    chkRegister.Checked = False
                    chkDNSSrv.Checked = False

                End If

                For Each Row In dgServers.Rows
                    ' Rows whose Tag is True are skipped and keep their current visibility and
                    ' style; only the other rows are shown, hidden and restyled here.
                    If Not Row.Tag Then
                        ' Backup rows show only when the device has backups and DNS SRV lookup is
                        ' off; with no primary name, DNS SRV was just unchecked, so visibility
                        ' then follows m_HasBackups alone.
                        Row.Visible = (m_HasBackups And Not chkDNSSrv.Checked)

                        If String.IsNullOrWhiteSpace(PrimaryName) Then
                            ' not enabled
                            Row.ReadOnly = True
                            Row.DefaultCellStyle.BackColor = SystemColors.Control
                            Row.DefaultCellStyle.ForeColor = SystemColors.ControlText
                            Row.DefaultCellStyle.SelectionBackColor = SystemColors.Control
                            Row.DefaultCellStyle.SelectionForeColor = SystemColors.ControlText
                        Else
                            ' enabled
                            Row.ReadOnly = False
                            Row.DefaultCellStyle.BackColor = SystemColors.Window
                            Row.DefaultCellStyle.ForeColor = SystemColors.ControlText
                            Row.DefaultCellStyle.SelectionBackColor = SystemColors.Highlight
                            Row.DefaultCellStyle.SelectionForeColor = SystemColors.HighlightText
                        End If
                    End If
                Next

            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        Finally

            ' This runs even after an exception, so the checkboxes always follow PrimaryName; a
            ' failure before the name is read leaves it empty and disables both boxes.
            If String.IsNullOrWhiteSpace(PrimaryName) Then

                ' SIP is disabled : uncheck Registration & DNS SRV Lookup checkboxes
                chkRegister.Checked = False
                chkDNSSrv.Checked = False

                chkRegister.Enabled = False
                chkDNSSrv.Enabled = False

            Else

                chkRegister.Enabled = True
                chkDNSSrv.Enabled = True

            End If

            ' This must come after the Enabled assignments above, because the group warning uses
            ' chkRegister.Enabled to tell whether SIP is on.
            SetGroupWarnState()

            m_IgnoreClicks = ignore

        End Try

    End Sub

    ''' <summary>
    ''' A False value is always passed on to the main form and the Apply and Cancel buttons, while
    ''' True is passed on only when m_InfoChanged is not already True. For example, a second True
    ''' call does nothing, but a repeated False call still runs.
    ''' </summary>
    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean

        Try
            If ChangedState = False Or m_InfoChanged <> ChangedState Then

                frmMaine.DefInstance.SetChangesPending(ChangedState)

                cmdApply.Enabled = ChangedState
                cmdCancel.Enabled = ChangedState

                m_InfoChanged = ChangedState
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function SetControlLocations() As Boolean

        Dim Diff As Integer
        Dim DefSize As Integer
        Dim NewVal As Integer
        Dim CurPos As Point

        Try

            If m_HasPreAnnBasic Or m_ShowRelayTone Then
                ' When pre-announce or relay tone controls take the first column, call priority
                ' moves to the video payload column; otherwise it takes the relay tone position.
                lblCallPriority.Left = lblRTPVideoPayload.Left
                lblCallPriority.TextAlign = ContentAlignment.MiddleRight
                cboCallPriority.Left = cboRTPVideoPayload.Left
            Else
                lblCallPriority.Left = lblRelayTone.Left
                lblCallPriority.TextAlign = ContentAlignment.MiddleLeft
                cboCallPriority.Left = cboRelayTone.Left
            End If

            If Me.AutoScroll Then
                ' AutoScrollPosition is zero or negative once the form scrolls, so adding its Y to
                ' the stored initial tops keeps the panels in place relative to the scrolled
                ' content.
                CurPos = Me.AutoScrollPosition
            Else
                CurPos = New Point(0, 0)
            End If

            PanelTransport.Top = m_InitModeTop + CurPos.Y
            PanelMode.Top = m_InitModeTop + CurPos.Y

            If m_HasSIPTrunk Or m_HasTransport Then
                PanelMain.Top = m_InitMainTop + CurPos.Y
                PanelButtons.Top = m_InitCmdTop + CurPos.Y
            Else
                ' Without the trunk or transport panels, PanelMain moves up to the scaled normal
                ' top, and PanelButtons moves up by the same amount. For example, with
                ' m_InitMainTop 200 and DefSize 120, Diff is 80, PanelMain goes to 120 and the
                ' buttons rise by 80. If the initial top is not above DefSize, neither panel is
                ' moved in this branch.
                DefSize = m_Scaler.ScaleHeightByCurrent(MAIN_NORM_TOP)
                If m_InitMainTop > DefSize Then

                    Diff = m_InitMainTop - DefSize

                    NewVal = m_InitMainTop - Diff
                    PanelMain.Top = NewVal + CurPos.Y

                    PanelButtons.Top = m_InitCmdTop - Diff + CurPos.Y
                End If
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function SetEncryptMediaState() As Boolean
        Try

            Dim EncryptEnabled As Boolean

            EncryptEnabled = chkSRTP.Checked

            ' The encryption method can be chosen only while SRTP is checked.
            cboEncryptMedia.Enabled = EncryptEnabled

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function


    Private Sub SetGroupListState()

        Try

            Dim groupenabled As Boolean = True
            Dim UseColor As Color = SystemColors.WindowText

            ' The outer test passes whenever the inner one does, so in effect only
            ' chkAskGroup.Checked greys out and disables the group list.
            If m_HasAskGroup Or chkAskGroup.Checked Then
                If chkAskGroup.Checked Then
                    groupenabled = False
                    UseColor = SystemColors.GrayText
                End If
            End If

            lvGroups.ForeColor = UseColor
            lvGroups.Enabled = groupenabled
            lblGroups.Enabled = groupenabled
            cmdAll.Enabled = groupenabled
            If groupenabled Then
                ' Groups can be modified
                cmdNone.Enabled = True
            Else
                ' Is Static Registration checked?
                If m_GroupsChecked.Count > 0 Then
                    '  - Yes: should leave None button enabled so user can clear all
                    '         group selections to turn no audio groups back to dynamic entry.
                    cmdNone.Enabled = True
                Else
                    ' - No: disable None button
                    cmdNone.Enabled = False
                End If
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try

    End Sub

    Private Sub SetGroupWarnState()

        Dim GroupWarn As Boolean = False

        Dim groupenabled As Boolean

        Try

            groupenabled = False
            ' This uses the same test as SetGroupListState, so the warning logic mirrors which
            ' mode the group list is in.
            If m_HasAskGroup Or chkAskGroup.Checked Then
                If chkAskGroup.Checked Then
                    groupenabled = True
                End If
            End If

            If groupenabled Then
                ' Static Registration : check if a supported dynamic entry format was chosen
                If Not m_HasAskGroup Then
                    GroupWarn = True
                    ToolTip1.SetToolTip(pbGroupWarn, "Dynamic Group Entry might not be supported on this device.")
                End If
            Else
                ' Is SIP enabled?
                If chkRegister.Enabled Then
                    ' Yes: at least one Audio Group must be selected
                    If m_GroupsChecked.Count = 0 Then
                        GroupWarn = True
                        ToolTip1.SetToolTip(pbGroupWarn, "No audio groups have been selected.")
                    End If
                End If
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        Finally
            ' The icon is shown or hidden in Finally, so an exception before GroupWarn is set
            ' leaves it hidden. A tooltip is set only when warning, so the old text may remain
            ' while the icon is hidden.
            pbGroupWarn.Visible = GroupWarn

        End Try

    End Sub

    Private Sub SetNumExtensions()

        Try

            Dim Count As Integer = lbExtensions.Items.Count

            ' With no extensions, every button that needs an existing entry is disabled, and
            ' adding stays possible.
            If Count = 0 Then
                lblExtensions.Text = "Extensions:  ( 0 present )"
                cmdEdit.Enabled = False
                cmdDelete.Enabled = False
                cmdDeleteAll.Enabled = False
                cmdCopyExt.Enabled = False
                cmdAdd.Enabled = True
                cmdAddRange.Enabled = True
            Else
                ' For example, a Count of 5 gives "Extensions:  ( 5 present )"; Edit, Delete and
                ' Copy then depend on the current selection.
                lblExtensions.Text = "Extensions:  ( " & Count & " present )"
                cmdDeleteAll.Enabled = True
                SetExtSelectedButtons()
                ' Both add buttons switch off once the count reaches MAX_SIP_EXTENSIONS, so no
                ' further entries can be started here.
                If Count >= MAX_SIP_EXTENSIONS Then
                    cmdAdd.Enabled = False
                    cmdAddRange.Enabled = False
                Else
                    cmdAdd.Enabled = True
                    cmdAddRange.Enabled = True
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub SetExtSelectedButtons()

        Try

            Dim Selected As Integer = lbExtensions.SelectedItems.Count

            ' Delete works on any selection, but Edit and Copy need exactly one selected
            ' extension.
            cmdDelete.Enabled = (Selected > 0)
            cmdEdit.Enabled = (Selected = 1)
            cmdCopyExt.Enabled = (Selected = 1)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Function SetNumTabs(ByVal NeedCount As Integer) As Boolean
        Dim CurCount As Integer
        Dim CurTab As Integer
        Dim OneTab As TabPage

        Try

            ' A negative count is treated as zero, which removes every tab.
            If NeedCount < 0 Then NeedCount = 0

            CurCount = TabControl1.TabCount

            If NeedCount > CurCount Then
                ' add tabs
                For CurTab = CurCount + 1 To NeedCount
                    ' New tabs are appended and titled with their 1-based position. For example,
                    ' going from 3 to 5 tabs adds "4" and "5".
                    TabControl1.TabPages.Add(CStr(CurTab))
                Next CurTab
            ElseIf NeedCount < CurCount Then
                ' remove tabs
                For CurTab = CurCount To NeedCount + 1 Step -1
                    ' Removal works from the last tab backwards, and each removed page is
                    ' disposed. For example, going from 3 to 1 tab removes the pages at indexes 2
                    ' and then 1.
                    OneTab = TabControl1.TabPages.Item(CurTab - 1)
                    TabControl1.TabPages.Remove(OneTab)
                    OneTab.Dispose()
                    OneTab = Nothing
                Next CurTab
            End If

            ' just in case, handle re-ordered tabs
            If TabControl1.TabCount <> CurCount Then
                ' Renumbering runs only when the count changed; it retitles each tab to its
                ' 1-based position so the titles stay "1" to N.
                For CurTab = 1 To TabControl1.TabCount
                    If StrComp(TabControl1.TabPages.Item(CurTab - 1).Text, CStr(CurTab)) <> 0 Then
                        TabControl1.TabPages.Item(CurTab - 1).Text = CStr(CurTab)
                    End If
                Next CurTab
            End If

            If TabControl1.TabCount = NeedCount Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' The tab sizes are recomputed in Finally, so they follow the current tab count even
            ' after a failure.
            SetTabPageSize()
        End Try
    End Function

    Private Function SetNightRingBasicState() As Boolean
        Try

            Dim NightRingEnabled As Boolean

            ' The group, tone and offset controls for basic night ring are usable only while its
            ' checkbox is checked.
            NightRingEnabled = chkNightRingBasic.Checked

            lblNightRingGroup.Enabled = NightRingEnabled
            cboNightRingGroup.Enabled = NightRingEnabled

            lblNightRingTone.Enabled = NightRingEnabled
            cboNightRingTone.Enabled = NightRingEnabled

            lblNightRingOffset.Enabled = NightRingEnabled
            lblNightRingOffsetValue.Enabled = NightRingEnabled
            tbNightRingOffset.Enabled = NightRingEnabled

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function SetNightRingStationState() As Boolean
        Try

            Dim NightRingEnabled As Boolean

            ' Checking station night ring hides the pre-announce, store and play, and play count
            ' controls; unchecking shows them again.
            NightRingEnabled = Not chkNightRingStation.Checked

            chkPreAnnAdv.Visible = NightRingEnabled
            chkStorePlay.Visible = NightRingEnabled
            lblPlayCount.Visible = NightRingEnabled
            cboPlayCount.Visible = NightRingEnabled

            ' The store and play info icon can appear only when the device allows any store and
            ' play slots.
            If m_MaxStorePlay > 0 Then
                pbStorePlay.Visible = NightRingEnabled
            Else
                pbStorePlay.Visible = False
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function SetPlayCountState() As Boolean

        Try

            ' The play count applies only while store and play is checked.
            lblPlayCount.Enabled = chkStorePlay.Checked
            cboPlayCount.Enabled = chkStorePlay.Checked

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function SetStorePlayState() As Boolean

        Try

            ' With a SIP trunk, this method leaves the store and play controls exactly as they
            ' are.
            If Not m_UseSIPTrunk Then
                Dim StorePlayers As Integer
                Dim StoreAvailable As Boolean

                StoreAvailable = True
                If Not m_HasAdvanced Then
                    StoreAvailable = False
                ElseIf m_MaxStorePlay > 0 Then
                    ' The limit counts the other extensions using store and play. A checked box
                    ' stays enabled even at the limit so it can be unchecked. For example, with a
                    ' limit of 2 and 2 others, an unchecked box is disabled and a checked one is
                    ' not. A limit of 0 means no limit check.
                    StorePlayers = dbAccess.SIPExtensions_GetNumOtherStorePlay(m_MacNum, m_ChannelNum, 1)
                    If (StorePlayers >= m_MaxStorePlay) AndAlso (Not chkStorePlay.Checked) Then
                        StoreAvailable = False
                    End If
                End If

                If StoreAvailable Then
                    ' enable checkbox:
                    chkStorePlay.Enabled = True
                    ' enable play count:
                    SetPlayCountState()
                Else
                    chkStorePlay.Enabled = False
                    lblPlayCount.Enabled = False
                    cboPlayCount.Enabled = False
                End If
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function SetTabPageSize() As Boolean
        Try
            Dim TabTotalWidth As Integer = m_Scaler.ScaleWidthByCurrent(24)
            Dim TabDefWidth As Integer = m_Scaler.ScaleWidthByCurrent(45)
            Dim TabHeight As Integer = m_Scaler.ScaleHeightByCurrent(18)

            Dim TabWidth As Integer = TabDefWidth

            Dim NumTab As Integer = TabControl1.TabCount

            If NumTab > 0 Then
                ' The tab width is the control width shared equally among the tabs, less one
                ' scaled pixel, and then kept between the scaled 24 and 45. For example, at a
                ' scale that returns its input, a width of 400 with 5 tabs gives 79, capped to 45,
                ' while 30 tabs give 12, raised to 24. With no tabs, the width is 45.
                TabWidth = (TabControl1.Width \ NumTab) - m_Scaler.ScaleWidthByCurrent(1)
                If TabWidth < TabTotalWidth Then
                    TabWidth = TabTotalWidth
                ElseIf TabWidth > TabDefWidth Then
                    TabWidth = TabDefWidth
                End If
            End If

            TabControl1.ItemSize = New Size(TabWidth, TabHeight)

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Sub SetupButtonImages()
        'Buttons on the dialog
        Try
            ' The scaler's flag picks the large or small set for all four images together, so they
            ' always match in size.
            If m_Scaler.UseLargeImages Then
                cmdApply.Image = My.Resources.ApplyLarge
                cmdCancel.Image = My.Resources.CancelLarge
                pbStorePlay.Image = My.Resources.InfoLarge
                pbGroupWarn.Image = My.Resources.WarningLarge
            Else
                cmdApply.Image = My.Resources.ApplySmall
                cmdCancel.Image = My.Resources.CancelSmall
                pbStorePlay.Image = My.Resources.InfoSmall
                pbGroupWarn.Image = My.Resources.WarningSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

#End Region 'Private Methods

End Class
