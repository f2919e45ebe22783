#Region " Namespaces "
Option Explicit On
Option Infer Off

Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports System.Runtime.Remoting.Messaging
#End Region

Friend Class frmSetChannelMode
#Region " Column Constants "
    ''' <summary>
    ''' Indexes of two hidden subitems that follow the five visible columns. FillList adds the MAC
    ''' number and then the device type in that order, and LaunchProgram reads them back. Adding a
    ''' visible column shifts these indexes.
    ''' </summary>
    Private Const COL_MAC As Integer = 5
    Private Const COL_TYPE As Integer = 6
#End Region

#Region " Class Variables - Main "
    ' The mode changes can take time, so the form executes them on a working thread.  While the
    ' work runs, a Stop button allows cancellation of the processing.

    ' This flag indicates when work is executing on another thread.
    Private m_Active As Boolean = False

    ' This flag indicates if we have been told to stop as fast as possible.
    Private m_Stopped As Boolean = False
#End Region

#Region " Class Variables - GUI "
    ' List Items can be shown Bold to highlight them.  These fonts are used for that.
    Private m_BoldFont As Font
    Private m_NormFont As Font

    ' Sorts Listview columns on user click.
    Private m_ListSorter As clsListViewSorter

    ' Adjusts form and contents when the DPI changes on screen.
    Private m_Scaler As New GuiScaler

    ' Colors used by form.
    Private ReadOnly m_FailColor As Color = Color.Red
#End Region

#Region " Class Types "
    ' Class used to package up the channel/mode info for the task being done.
    Private Class WorkItem
        Public Property MacNum As String = ""
        Public Property Channel As Integer = 0
        Public Property DevType As Integer = 0
        Public Property lvItem As ListViewItem = Nothing
    End Class

    Private Delegate Function FillListDelegate(ByVal CommitFail As Boolean, ByVal FailItems As HashSet(Of String)) As Boolean
    Private Delegate Function ProgramItemsDelegate(ByVal Items As List(Of WorkItem), ByVal OneWayFlag As Boolean, _
     ByRef AnyChanged As Boolean, ByRef CommitFail As Boolean) As Boolean
#End Region

#Region " Form Methods "
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        ' Whenever system DPI changes, this sub gets called to resize the controls based on the setting.

        Try
            ' Base scaling runs first. The scaler then records the factor so SetupButtonImages
            ' picks the matching image size.
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()
            GuiScaler.ScaleListViewColumns(Me.lv1, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmSetChannelMode_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Form initialization.

        Try
            Me.Icon = My.Resources.BoxGray
            ' Both fonts are derived from the list font so highlighted rows keep its face and
            ' size.
            m_BoldFont = New Font(Me.lv1.Font, FontStyle.Bold)
            m_NormFont = New Font(Me.lv1.Font, FontStyle.Regular)

            m_ListSorter = New clsListViewSorter
            m_ListSorter.ColumnForSort = Me.chDevice.Index

            ' The first fill marks no failures.
            FillList(False, Nothing)
            SetEnvironmentNormal()
            UpdateStatusBarMsg("", WORK_COLOR)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmSetChannelMode_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' This event is called just before the form closes, and it gives the form a chance to cancel the
        ' form closing event if need to.

        Try
            ' Closing is refused while the worker runs, because the worker still updates this
            ' form's controls.
            If (m_Active) Then
                e.Cancel = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles cmdClose.Click
        ' Close the form if we are not running.

        Try
            If (Not m_Active) Then
                Me.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles cmdNone.Click
        ' Forces all item checks off.

        Try
            If (Not m_Active) Then
                UpdateStatusBarMsg("", WORK_COLOR)
                ClearAllItems()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdSelectOW_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles cmdSelectOW.Click
        ' Check all items in one-way mode.

        Try
            If (Not m_Active) Then
                UpdateStatusBarMsg("", WORK_COLOR)
                CheckAllItems(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdSelectTB_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles cmdSelectTB.Click
        ' Check all items in talkback mode.

        Try
            If (Not m_Active) Then
                UpdateStatusBarMsg("", WORK_COLOR)
                CheckAllItems(False)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles cmdStop.Click
        ' Stop the work as fast as we can.

        Try
            ' Only sets the flag. ProgramItems reads it before each item.
            m_Stopped = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdOneWay_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOneWay.Click
        ' Sets selected channels to one way mode.

        Try
            If (Not m_Active) Then
                LaunchProgram(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdTalkback_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdTalkback.Click
        ' Sets selected channels to talkback mode.

        Try
            If (Not m_Active) Then
                LaunchProgram(False)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub lv1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lv1.ColumnClick
        ' Sorts a column based on clicking of the header for that column.

        Try
            If (Not m_Active) Then
                ' Channels sort numerically so that 10 comes after 9, not after 1.
                If (e.Column = Me.chChannel.Index) Then
                    ' For channels, use numeric sort.
                    m_ListSorter.SortOnColumnClick(Me.lv1, e.Column, True)
                Else
                    ' Otherwise, just use normal sort.
                    m_ListSorter.SortOnColumnClick(Me.lv1, e.Column)
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub lv1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lv1.ItemCheck
        ' User is trying to change the check state.

        Try
            ' Checks are frozen only while work runs and the list is enabled. FillList disables
            ' the list while rebuilding, so it can set checks during a run.
            If (m_Active And Me.lv1.Enabled) Then
                e.NewValue = e.CurrentValue
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub CheckAllItems(ByVal OneWayFlag As Boolean)
        ' Checks all items based on the value of the onewayflag.

        Dim item As ListViewItem

        Try
            Me.lv1.BeginUpdate()

            For Each item In Me.lv1.Items
                ' Clears any red and bold failure marking left from an earlier run.
                RestoreItemFont(item)
                ' Rows whose current mode matches the chosen one are checked, and all others are
                ' unchecked.
                If (CBool(item.Tag) = OneWayFlag) Then
                    If (Not item.Checked) Then
                        item.Checked = True
                    End If
                Else
                    If (item.Checked) Then
                        item.Checked = False
                    End If
                End If
            Next item

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            Me.lv1.EndUpdate()
        End Try
    End Sub

    Private Sub ClearAllItems()
        ' Clears the checked state of all items.

        Dim item As ListViewItem

        Try
            Me.lv1.BeginUpdate()

            For Each item In Me.lv1.Items
                RestoreItemFont(item)
                If (item.Checked) Then item.Checked = False
            Next item

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            Me.lv1.EndUpdate()
        End Try
    End Sub
#End Region

#Region " GUI Methods "
    Private Function FillList(ByVal CommitFail As Boolean, ByVal FailItems As HashSet(Of String)) As Boolean
        ' Fill the list with channels.  If requested, the failed items are set as checked.

        Dim channels As List(Of dbChannel) = Nothing
        Dim boxes As Dictionary(Of String, dbBox) = Nothing
        Dim devtypes As Dictionary(Of Integer, dbDevType) = Nothing
        Dim features As Dictionary(Of String, FeatureSet) = Nothing

        Dim retval As Boolean = True
        Dim MacNum As String, Channel As Integer, DevType As Integer, ChanNum As String, DevName As String, OneWayFlag As Boolean
        Dim DevDesc As String, Model As Version, AllowedFlag As Boolean
        Dim lvItem As ListViewItem
        Dim fset As FeatureSet
        Dim conn As BoxConditions
        Dim boxitem As dbBox
        Dim chanitem As dbChannel
        Dim serials As HashSet(Of String)
        Dim feats As List(Of FeatureTypes)

        Try
            ' If the list is on another thread, invoke this.
            If (Me.lv1.InvokeRequired) Then
                ' After a commit failure this is called from the worker. It re-runs on the UI
                ' thread and passes back its result.
                If (Not Me.lv1.Invoke(New FillListDelegate(AddressOf FillList), CommitFail, FailItems)) Then
                    retval = False
                End If
                Exit Try
            End If

            Try
                ' Start list fill.
                Me.lv1.Items.Clear()
                Me.lv1.BeginUpdate()
                Me.lv1.Enabled = False
                ' Sorting is off during the fill so rows are not re-sorted on each add. The
                ' previous column sort is applied once at the end.
                Me.lv1.ListViewItemSorter = Nothing
                ' FailItems is never Nothing below this point, so the Contains test needs no
                ' guard.
                If (FailItems Is Nothing) Then FailItems = New HashSet(Of String)

                ' Get mode data objects.
                If (Not dbAccess.Channels_GetAllWithMode(channels)) Then
                    retval = False
                ElseIf (channels.Count > 0) Then
                    ' Only boxes in the StateLoaded scan state that also pass the one-way device
                    ' condition are loaded.
                    conn = New BoxConditions
                    conn.UseScanState = True
                    conn.ScanState = CByte(ScanStates.StateLoaded)
                    conn.DevCondition = DevConditionTypes.OneWayFlag
                    If (Not dbAccess.Boxes_GetAll(boxes, conn)) Then
                        retval = False
                    ElseIf (boxes.Count = 0) Then
                        ' With no boxes nothing is listed. SetEnvironmentNormal then disables both
                        ' button groups.
                        retval = False
                    Else
                        dbAccess.DevTypes_GetAll(devtypes)
                        feats = New List(Of FeatureTypes)
                        feats.Add(FeatureTypes.GB_PageOnlyChans)
                        feats.Add(FeatureTypes.GB_LineOutToggle)
                        serials = New HashSet(Of String)
                        For Each chanitem In channels
                            serials.Add(chanitem.MacNum)
                        Next chanitem
                        ' A failed feature load still fills the list. Feature lookups are skipped
                        ' when features is Nothing.
                        If (Not dbAccess.Features_GetMultiSet(features, feats, serials, False)) Then
                            retval = False
                        End If

                        For Each chanitem In channels
                            AllowedFlag = True : fset = Nothing
                            MacNum = chanitem.MacNum : Channel = chanitem.Channel
                            ' A channel whose box was not loaded is left out, and the fill reports
                            ' failure.
                            If (Not boxes.ContainsKey(MacNum)) Then
                                retval = False : Continue For
                            End If
                            DevDesc = "" : boxitem = boxes(MacNum)
                            DevType = boxitem.DevType : Model = boxitem.GetVersion : DevName = boxitem.BoxName
                            ' Boxes without a name are shown by their MAC number.
                            If (DevName.Length = 0) Then DevName = MacNum
                            If (features IsNot Nothing AndAlso features.ContainsKey(MacNum)) Then fset = features(MacNum)

                            ' Exclude types for which the channel should not be set.
                            If (AllowedFlag) Then
                                ' A channel is listed only if the model allows one-way toggling
                                ' and does not allow line-out toggling. When the page-only feature
                                ' applies, the channel must also not be in the hands-free channel
                                ' list.
                                AllowedFlag = DEVINFO(DevType).AllowOneWayToggle(Model)
                            End If
                            If (AllowedFlag) Then
                                AllowedFlag = Not DEVINFO(DevType).AllowLineOutToggle(fset, Model)
                            End If
                            If (AllowedFlag) Then
                                If (fset IsNot Nothing AndAlso DEVINFO(DevType).PageOnlyChans.HasFeature(fset, Model) AndAlso _
                                 fset.GetFeatStringValues(FeatureTypes.GB_PageOnlyChans).Contains(Channel)) Then
                                    AllowedFlag = False
                                End If
                            End If

                            ' Fill in the list item.
                            If (AllowedFlag) Then
                                If (devtypes IsNot Nothing AndAlso devtypes.ContainsKey(DevType)) Then DevDesc = devtypes(DevType).Description
                                ' Devices with a global one-way setting take the mode from the
                                ' box; all others take it from the channel.
                                If (DEVINFO(DevType).OneWayGlobal) Then
                                    OneWayFlag = boxitem.OneWayFlag
                                Else
                                    OneWayFlag = chanitem.OneWayFlag
                                End If
                                ' The key joins the MAC number and the zero-based channel with
                                ' ";". It becomes the item Name and is matched against the failed
                                ' set after a commit failure.
                                ChanNum = MacNum & ";" & Channel
                                lvItem = New ListViewItem(DevName)
                                ' The Tag holds the current mode as a Boolean. The select buttons
                                ' and the font restore read it.
                                lvItem.Tag = OneWayFlag
                                ' Without this, subitems take the item's style, and the
                                ' per-subitem colors and fonts set below would not show.
                                lvItem.UseItemStyleForSubItems = False
                                lvItem.Name = ChanNum
                                ' Shown one-based, so stored channel 0 displays as 1.
                                ' LaunchProgram subtracts one when reading it back.
                                lvItem.SubItems.Add(CStr(Channel + 1))
                                lvItem.SubItems.Add(chanitem.DialCode)
                                lvItem.SubItems.Add(DevDesc)
                                lvItem.SubItems.Add(ModeDesc(OneWayFlag))
                                If (CommitFail And FailItems.Contains(ChanNum)) Then
                                    ' Reinitialize the commit fail and set the appropriate color and font.
                                    lvItem.Checked = True
                                    lvItem.SubItems(chMode.Index).ForeColor = m_FailColor
                                    lvItem.SubItems(chMode.Index).Font = m_BoldFont
                                Else
                                    ' Set commit fail to none and set the appropriate color.
                                    lvItem.SubItems(chMode.Index).ForeColor = ModeColor(OneWayFlag)
                                End If
                                ' These two subitems must land at COL_MAC and COL_TYPE. They have
                                ' no column header, so they are not shown.
                                lvItem.SubItems.Add(MacNum)
                                lvItem.SubItems.Add(CStr(DevType))
                                Me.lv1.Items.Add(lvItem)
                            End If
                        Next chanitem
                    End If
                End If

                ' Make sure view is reset for column widths.
                Me.lv1.Columns(Me.lv1.Columns.Count - 1).Width = -2

                ' Resort the list if it had been previously sorted by column.
                If (m_ListSorter.DidColumnSort) Then
                    m_ListSorter.SortListView(Me.lv1)
                End If
            Catch ex As Exception
                retval = False : Trace.WriteLine(ex.ToString())
            Finally
                Me.lv1.Enabled = True
                Me.lv1.EndUpdate()
            End Try
        Catch ex As Exception
            retval = False : Trace.WriteLine(ex.ToString())
        End Try

        Return retval
    End Function

    Private Sub LaunchProgram(ByVal OneWayFlag As Boolean)
        ' This sub checks channels that are checked and presents a message that the mode will be set.

        Dim strMsg As String, wrk As WorkItem
        Dim lvItem As ListViewItem
        Dim Items As New List(Of WorkItem)

        Try
            UpdateStatusBarMsg("", WORK_COLOR)

            Try
                Me.lv1.BeginUpdate()
                Me.Cursor = Cursors.WaitCursor
                For Each lvItem In Me.lv1.Items
                    RestoreItemFont(lvItem)
                    If (lvItem.Checked) Then
                        ' Place modes to set into job list since they are ready to set.
                        wrk = New WorkItem
                        wrk.MacNum = lvItem.SubItems(COL_MAC).Text
                        ' The Channel column is one-based and is converted back to the stored
                        ' zero-based value.
                        wrk.Channel = CInt(lvItem.SubItems(chChannel.Index).Text) - 1
                        wrk.DevType = CInt(lvItem.SubItems(COL_TYPE).Text)
                        wrk.lvItem = lvItem
                        Items.Add(wrk)
                    End If
                Next lvItem
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            Finally
                Me.lv1.EndUpdate() : Me.Cursor = Cursors.Default
            End Try

            If (Items.Count = 0) Then
                strMsg = "Please select the channels that will have their mode changed."
                MsgBox(strMsg, MsgBoxStyle.Exclamation, "Selection Required")
            Else
                strMsg = "Selected channels will be set to " & ModeDesc(OneWayFlag) & ".  Do you want to continue?"
                If (MsgBox(strMsg, MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, "Change Mode") = MsgBoxResult.Yes) Then
                    ' Start the mode changes on a working thread.
                    Try
                        ' The form must be marked active before the worker starts, so buttons,
                        ' closing and item checks are locked from the first item.
                        SetEnvironmentActive()
                        ' BeginInvoke runs ProgramItems on a thread-pool thread and calls
                        ' ProgramComplete when it ends. The two False values only seed the ByRef
                        ' outputs; their results come back through EndInvoke.
                        Call New ProgramItemsDelegate(AddressOf ProgramItems).BeginInvoke(Items, OneWayFlag, False, _
                         False, AddressOf ProgramComplete, Nothing)
                    Catch ex As Exception
                        SetEnvironmentNormal()
                        strMsg = "Mode changes could not be performed at this time."
                        UpdateStatusBarMsg(strMsg, m_FailColor)
                        Trace.WriteLine(ex.ToString())
                    End Try
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Function ModeColor(ByVal OneWayFlag As Boolean) As Color
        ' Gets the mode color for the flag.

        If (OneWayFlag) Then
            Return Color.RoyalBlue
        End If
        Return Color.DarkViolet
    End Function

    Private Function ModeDesc(ByVal OneWayFlag As Boolean) As String
        ' Gets the mode description.

        If (OneWayFlag) Then
            Return "One-Way"
        End If
        Return "Talkback"
    End Function

    ''' <summary>
    ''' Runs on the worker's thread-pool thread, not the UI thread. The status and environment
    ''' helpers marshal themselves.
    ''' </summary>
    Private Sub ProgramComplete(ByVal ar As IAsyncResult)
        ' This sub is called when the mode changes are completed.
        ' We will display the program has completed and will also refresh
        ' the main display if any mode was changed.

        Dim msg As String, execok As Boolean = False, AnyChanged As Boolean = False
        Dim CommitFail As Boolean = False

        Try
            ' The AsyncResult returns the delegate that started the work, which is needed to call
            ' EndInvoke and read the ByRef outputs. If EndInvoke throws, execok stays False and a
            ' failure is shown.
            execok = CBool(CType(CType(ar, AsyncResult).AsyncDelegate, ProgramItemsDelegate).EndInvoke(AnyChanged, _
             CommitFail, ar))

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Try
            If (execok) Then
                ' All items were completed successfully.
                msg = "Mode change was completed for all selected channels"
                UpdateStatusBarMsg(msg, GOOD_COLOR)
            Else
                ' Not all items were successful.
                If (CommitFail) Then
                    msg = "Commit Failure : Mode changes could not be finalized"
                Else
                    msg = "Mode change was not completed for all selected channels"
                End If
                UpdateStatusBarMsg(msg, m_FailColor)
            End If

            If (AnyChanged) Then
                ' Change at least one mode so update the display if needed.
                frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        Finally
            ' Reset status bar.
            SetEnvironmentNormal()
        End Try
    End Sub

    Private Function ProgramItems(ByVal Items As List(Of WorkItem), ByVal OneWayFlag As Boolean, _
     ByRef AnyChanged As Boolean, ByRef CommitFail As Boolean) As Boolean
        ' This is the function used for the task of programming the mode for a group of channels.

        Dim Abort As Boolean, FuncRes As Boolean, MacNum As String, Channel As Integer, DevType As Integer
        Dim TransKey As String = "", ItemOK As Boolean
        Dim OneWayGlobal As Boolean, Changed As Boolean, BoxChanged As Boolean, wrk As WorkItem, SaveSuccess As Boolean
        Dim FailItems As HashSet(Of String)

        Try
            ' Variables used to allow restart of process if commit fails on a batch.
            Abort = False : AnyChanged = False : CommitFail = False : FailItems = New HashSet(Of String)

            ' Begin a transaction with multi-mode.
            If (Not dbAccess.Transaction_MultiBegin()) Then
                ' Could not establish a holding transaction.
                Abort = True : Exit Try
            End If

            Try
                ' Program the changes and get status for completion.
                For Each wrk In Items
                    ' Every item is added before the stop test. A failed end of the
                    ' multi-transaction therefore checks the whole batch again, including items
                    ' skipped after Stop.
                    FailItems.Add(wrk.lvItem.Name)
                    ' Stop is only checked between items, so the item in progress always finishes.
                    ' Skipped items never reach SetItemResult, so their rows keep their previous
                    ' look.
                    If (m_Stopped) Then Abort = True : Continue For
                    Try
                        ' Initialize the item data and the transaction.
                        TransKey = "" : FuncRes = True : ItemOK = False
                        BoxChanged = False : MacNum = wrk.MacNum : Channel = wrk.Channel : DevType = wrk.DevType
                        OneWayGlobal = DEVINFO(DevType).OneWayGlobal
                        ' Each item gets its own transaction inside the multi-transaction, so a
                        ' failing item is rolled back on its own.
                        If (Not dbAccess.Transaction_Begin(TransKey)) Then
                            FuncRes = False : Exit Try
                        End If

                        If (FuncRes) Then
                            ' Set one-way mode.
                            SaveSuccess = False
                            ' For devices with a global one-way setting, the overload without a
                            ' channel is used and the box flag is set too, so the whole device
                            ' switches together.
                            If (OneWayGlobal) Then
                                If (Not dbAccess.Channels_SetOneWayFlag(MacNum, OneWayFlag, SaveSuccess)) Then FuncRes = False
                            Else
                                If (Not dbAccess.Channels_SetOneWayFlag(MacNum, Channel, OneWayFlag, SaveSuccess)) Then FuncRes = False
                            End If
                            ' A change counts only when the call succeeded and also reported a
                            ' save through SaveSuccess.
                            If (FuncRes And SaveSuccess) Then BoxChanged = True
                        End If

                        If (FuncRes) Then
                            ' Set one way flag for whole device if needed.
                            If (OneWayGlobal) Then
                                SaveSuccess = False
                                If (Not dbAccess.Boxes_SetOneWayGlobal(MacNum, OneWayFlag, SaveSuccess)) Then
                                    FuncRes = False
                                ElseIf (SaveSuccess) Then
                                    BoxChanged = True
                                End If
                            End If
                        End If

                        If (FuncRes) Then
                            ' Set update required flag.
                            If (BoxChanged) Then
                                ' The box is flagged for update only when one of the saves
                                ' reported a change.
                                If (Not dbAccess.Boxes_SetUpdateRequired(True, MacNum)) Then FuncRes = False
                            End If
                        End If

                        If (Not FuncRes) Then
                            ' All or part of the changes were not successful.
                            dbAccess.Transaction_Rollback()
                        Else
                            ' Attempt to commit all changes.
                            If (Not dbAccess.Transaction_Commit()) Then
                                ' Commit failure.
                                FuncRes = False
                            Else
                                ' All changes were commited to db.
                                TransKey = "" : ItemOK = True
                                ' Changed stays True once any committed item stored a change.
                                If (BoxChanged) Then Changed = True
                            End If
                        End If
                    Catch ex As Exception
                        ' An exception inside an item rolls back that item's transaction by its
                        ' key and marks the run as failed.
                        Abort = True : dbAccess.Transaction_Rollback(TransKey) : Trace.WriteLine(ex.ToString())
                    Finally
                        ' Set the results for the item.
                        SetItemResult(wrk.lvItem, ItemOK, OneWayFlag)
                        ' A failed item marks the run as failed but does not end the loop. Later
                        ' items are still attempted.
                        If (Not ItemOK) Then Abort = True
                    End Try
                Next wrk

            Catch ex As Exception
                Abort = True : Trace.WriteLine(ex.ToString())
            Finally
                ' End the transaction which will either commit or all rollback all saved db transactions.
                If (dbAccess.Transaction_MultiEnd()) Then
                    ' Changes are reported only when the multi-transaction ended well, because on
                    ' failure nothing was kept.
                    AnyChanged = Changed
                Else
                    ' The save failed.  Therefore, all changes have been rolled back.
                    Abort = True
                    ' Lets ProgramComplete show the commit failure message instead of the generic
                    ' one.
                    CommitFail = True
                    ' The multi-transaction end failed, so every change in this batch was rolled
                    ' back. The list is reloaded from the database on the UI thread, and every
                    ' batch item is checked again and marked red and bold so the user can retry
                    ' it.
                    FillList(True, FailItems)
                End If
            End Try

            Return (Not Abort)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return False
    End Function

    Private Sub RestoreItemFont(ByVal lvItem As ListViewItem)
        ' Restore the item color and font.

        Try
            If (lvItem Is Nothing) Then Exit Sub
            Dim col As Integer = Me.chMode.Index, OneWayFlag As Boolean = CBool(lvItem.Tag)
            lvItem.SubItems(col).ForeColor = ModeColor(OneWayFlag)
            lvItem.SubItems(col).Font = m_NormFont
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Delegate Sub SetEnvironmentNormalDelegate()
    Private Sub SetEnvironmentActive()
        ' Sets the UI environment into an active state.

        Try
            ' The stop flag is cleared for each new run.
            m_Active = True : m_Stopped = False
            Me.cmdStop.Enabled = True : Me.cmdStop.Visible = True
            Me.cmdClose.Enabled = False : Me.cmdTalkback.Enabled = False
            Me.cmdOneWay.Enabled = False : Me.gbSelect.Enabled = False
            ' Removing the sorter keeps rows in place while results are written.
            Me.lv1.SelectedItems.Clear() : Me.lv1.ListViewItemSorter = Nothing
            UpdateStatusBarMsg("Performing mode changes...", WORK_COLOR)
            Me.Cursor = Cursors.WaitCursor
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub SetEnvironmentNormal()
        ' Sets the UI environment into an inactive state.

        Try
            ' Called from ProgramComplete on a worker thread. Invoke blocks until the UI has been
            ' reset.
            If (Me.InvokeRequired) Then
                Me.Invoke(New SetEnvironmentNormalDelegate(AddressOf SetEnvironmentNormal))
                Exit Try
            End If
            Try
                ' With no rows, both groups stay disabled so no work can be started.
                If (Me.lv1.Items.Count = 0) Then
                    Me.gbMode.Enabled = False : Me.gbSelect.Enabled = False
                Else
                    Me.cmdStop.Visible = False : Me.cmdStop.Enabled = False
                    Me.cmdClose.Enabled = True : Me.cmdTalkback.Enabled = True
                    Me.cmdOneWay.Enabled = True : Me.gbMode.Enabled = True
                    Me.gbSelect.Enabled = True
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            Finally
                ' m_Active is cleared even if the control updates throw, so the form can always be
                ' closed again.
                m_Active = False : Me.Cursor = Cursors.Default
            End Try
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Delegate Sub SetItemResultDelegate(ByVal lvItem As ListViewItem, ByVal Result As Boolean, ByVal OneWayFlag As Boolean)
    Private Sub SetItemResult(ByVal lvItem As ListViewItem, ByVal Result As Boolean, ByVal OneWayFlag As Boolean)
        ' This sub is used to set the given item based on the result value in the GUI.

        Try
            If (Me.lv1.InvokeRequired) Then
                ' BeginInvoke lets the worker continue without waiting for the UI. Updates are
                ' posted and run in order on the UI thread.
                Me.lv1.BeginInvoke(New SetItemResultDelegate(AddressOf SetItemResult), lvItem, Result, OneWayFlag)
                Exit Sub
            End If

            If (lvItem Is Nothing) Then Exit Sub
            Dim col As Integer = Me.chMode.Index
            ' Only a successful change updates the Tag, so later selections and font restores use
            ' the new mode. A failure keeps the old mode and is shown red and bold.
            If (Result) Then
                ' Change was successful.
                lvItem.Tag = OneWayFlag
                lvItem.SubItems(col).Text = ModeDesc(OneWayFlag)
                lvItem.SubItems(col).ForeColor = ModeColor(OneWayFlag)
                lvItem.SubItems(col).Font = m_NormFont
            Else
                ' Change failed.
                lvItem.SubItems(col).ForeColor = m_FailColor
                lvItem.SubItems(col).Font = m_BoldFont
            End If
            ' Scrolls so the row just processed is visible as the batch runs.
            lvItem.EnsureVisible()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub SetupButtonImages()
        ' Set the images for the buttons depending on large/small.

        Try
            If (m_Scaler.UseLargeImages) Then
                Me.cmdStop.Image = My.Resources.CancelLarge
            Else
                Me.cmdStop.Image = My.Resources.CancelSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Delegate Sub UpdateStatusBarMsgDelegate(ByVal MsgText As String, ByVal MsgColor As Color)
    Private Sub UpdateStatusBarMsg(ByVal MsgText As String, ByVal MsgColor As Color)
        ' Updates the status bar message with the given information.

        Try
            If (Me.InvokeRequired) Then
                Me.Invoke(New UpdateStatusBarMsgDelegate(AddressOf UpdateStatusBarMsg), MsgText, MsgColor)
                Exit Try
            End If
            ' Blank or whitespace-only text is replaced by a single space.
            Me.StatusLabelMsg.Text = If(String.IsNullOrWhiteSpace(MsgText), " ", MsgText)
            Me.StatusLabelMsg.ForeColor = MsgColor
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
#End Region

End Class
