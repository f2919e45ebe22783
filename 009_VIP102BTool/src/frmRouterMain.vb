''' <summary>
''' Shows and edits the routes of one device, keyed by MacNum, in one of two views picked with radio
''' buttons: unicast-to-multicast or multicast-to-unicast. LoadData fills the source list with the
''' inputs whose MCast flag matches m_Router.ActiveView. Selecting a source makes FillDestList load
''' the outputs that share that source's output-list number, and also updates the link icon. Adds
''' and edits go through the frmRouterEdit dialog and then refresh one row, or reload everything if
''' that fails. Deletes run inside database transactions and also mark the device as needing an
''' update in the database and in the main form. The shared m_IgnoreClicks flag stops the selection
''' and check handlers from running while code repopulates controls.
''' </summary>
Friend Class frmRouterMain
    Inherits System.Windows.Forms.Form


    'Declarations
    Private Const COL_SRC_OUTPUT As Integer = 3

    ''' <summary>
    ''' Back color of pbLink, the icon that SetLinkState shows when the selected source's output
    ''' list is also used by another input.
    ''' </summary>
    Public Shared ReadOnly LINK_COLOR As Color = Color.SkyBlue

    'Instance Vars
    Private m_MacNum As String
    ''' <summary>
    ''' Created in the Load handler before anything reads ActiveView, and passed to the edit and
    ''' wizard dialogs so they all work on the same router object; it also supplies description
    ''' strings and MaxUnicastRoutes.
    ''' </summary>
    Private m_Router As clsRouter
    ''' <summary>
    ''' When True, the selection, CheckedChanged and view-click handlers do nothing. Methods that
    ''' repopulate lists save the old value, set True, and restore the saved value in Finally, so a
    ''' nested call cannot clear the flag early.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    ''' <summary>
    ''' Sorter for lvSrc, configured in CreateListSorters on the address column. It keeps the last
    ''' column chosen by a header click and is reapplied after every reload.
    ''' </summary>
    Private m_SrcSorter As clsListViewSorter
    ''' <summary>
    ''' Sorter for lvDst, set up the same way as m_SrcSorter and reapplied at the end of every
    ''' FillDestList.
    ''' </summary>
    Private m_DstSorter As clsListViewSorter
    ''' <summary>
    ''' Tracks the cumulative scale factor from ScaleControl; its UseLargeImages decides which
    ''' warning icon SetupButtonImages loads.
    ''' </summary>
    Private m_Scaler As New GuiScaler()


    ''' <summary>
    ''' Does only the designer setup; data loading waits for the Load event, so MacNum can be set
    ''' after construction and before the form is shown.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Runs on DPI or font scaling. After the base class resizes the controls, it updates the
    ''' scaler's factor, picks the warning icon size, and scales the column widths of both lists by
    ''' the same factor.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, _
                                         ByVal specified As System.Windows.Forms.BoundsSpecified)

        ' Any failure is only traced, so a scaling problem cannot stop the form from opening.
        Try

            'Let the system to its thing first
            MyBase.ScaleControl(factor, specified)

            'Adjust our scale factor
            m_Scaler.AdjustCurrentFactor(factor)

            'Scale images for our buttons to the user selected size
            Me.SetupButtonImages()

            'Handle the list views
            GuiScaler.ScaleListViewColumns(Me.lvSrc, factor)
            GuiScaler.ScaleListViewColumns(Me.lvDst, factor)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' The order matters: the router must exist before RefreshViewControls reads ActiveView, and
    ''' the sorters must exist before LoadData and FillDestList call SortListView on them.
    ''' </summary>
    Private Sub frmRouterMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try

            'Make our router object
            m_Router = New clsRouter()

            'Set control properties
            lblWarning.ForeColor = modVIPTool.FAIL_COLOR
            pbLink.BackColor = LINK_COLOR
            ' A 100 ms show delay and a 15 s visible time give enough time to read the two-line
            ' route warning that SetRouteWarning puts in these tooltips.
            ToolTip1.InitialDelay = 100
            ToolTip1.AutoPopDelay = 15000

            'Create our list sorters
            CreateListSorters()

            'Initialize controls
            RefreshViewControls()

            'Get the data
            LoadData()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Cleared even if loading threw, so the selection and view handlers are not blocked
            ' for the life of the form.
            m_IgnoreClicks = False
        End Try

    End Sub

    ''' <summary>
    ''' Device key for every database call on this form; it must be set before the form loads,
    ''' because the Load handler calls LoadData with it.
    ''' </summary>
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal value As String)
            m_MacNum = value
        End Set
    End Property

    ''' <summary>
    ''' Opens the edit dialog with InputID 0 for a new route and reads back the ID the dialog
    ''' assigned. On OK, the new row is fetched and appended. If that does not happen, the Finally
    ''' block reloads the whole list, so the view cannot stay out of step with the database.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim frm As frmRouterEdit = Nothing
        Dim InputID As Integer = 0
        Dim bDidRefresh As Boolean = False
        Dim dlgResult As DialogResult = Windows.Forms.DialogResult.None
        Dim InputRec As VoipDataAccess.DataItems.dbRouterInput = Nothing

        Try
            'Edit dialog
            frm = New frmRouterEdit()
            frm.RouterObject = m_Router
            frm.InputID = 0
            dlgResult = frm.ShowDialog()
            InputID = frm.InputID
            frm.Dispose()

            'Update controls
            If (dlgResult = Windows.Forms.DialogResult.OK) Then
                ' Only IDs 1 to 500 are fetched and added, which matches the 500-source cap
                ' enforced in SetCountButtons. An ID outside that range after OK falls through to
                ' the full reload.
                If (InputID >= 1 And InputID <= 500) Then
                    If (modVIPTool.dbAccess.RouterInputs_GetItem(Me.m_MacNum, InputID, InputRec) = True) Then
                        ' Passing Nothing as the list item makes RefreshOnAddEdit append a new row
                        ' and select it, instead of changing an existing row.
                        If (RefreshOnAddEdit(InputRec, Nothing) = True) Then bDidRefresh = True
                    End If

                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            'Reload everything if update failed
            If ((dlgResult = Windows.Forms.DialogResult.OK) And (bDidRefresh = False)) Then Me.LoadData()
        End Try

    End Sub

    ''' <summary>
    ''' Same path as the Delete key in lvSrc_KeyDown.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Try
            DeleteSelectedSource()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Asks first, with No as the default button. On success it clears the source list directly
    ''' instead of reloading, because no inputs remain. FillDestList then finds no selection and
    ''' empties the destinations, and the main form is told the device needs an update.
    ''' </summary>
    Private Sub cmdDeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteAll.Click

        Try

            'Verify
            If (MsgBox("Delete ALL defined routes on this device?", _
                       MsgBoxStyle.Question Or MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Delete All Routes") = MsgBoxResult.Yes) Then

                'Execute
                Me.Cursor = Cursors.WaitCursor
                If (DeleteAllRoutes() = True) Then
                    lvSrc.Items.Clear()
                    FillDestList()
                    SetRouteWarning()
                    SetCountButtons()
                    SetSelectButtons()
                    frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                Else
                    ' The cursor is reset before the message box so the error is not shown under a
                    ' wait cursor; Finally resets it again on every path.
                    Me.Cursor = Cursors.Default
                    MsgBox("Unable to delete all defined routes on this device.", MsgBoxStyle.Exclamation, "Data Error")
                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Deletes only the inputs of the current view. The unicast view passes MCast False, so only
    ''' unicast inputs go and the multicast inputs stay. The UI is refreshed the same way as in
    ''' Delete All.
    ''' </summary>
    Private Sub cmdDeleteView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteView.Click

        Dim strView As String
        Dim bMCastSource As Boolean

        Try

            'User prompt
            If (m_Router.ActiveView = clsRouter.VIEW_UNICAST) Then
                bMCastSource = False
                strView = "Unicast to Multicast"
            Else
                bMCastSource = True
                strView = "Multicast To Unicast"
            End If
            If (MsgBox(String.Format("Delete all '{0}' routes on this device?", strView), _
                       MsgBoxStyle.Question Or MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, _
                       "Delete View") = MsgBoxResult.Yes) Then

                Me.Cursor = Cursors.WaitCursor
                If (DeleteAllView(bMCastSource) = True) Then
                    lvSrc.Items.Clear()
                    FillDestList()
                    SetRouteWarning()
                    SetCountButtons()
                    SetSelectButtons()
                    frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                Else
                    Me.Cursor = Cursors.Default
                    MsgBox(String.Format("Unable to delete all '{0}' routes on this device.", strView), MsgBoxStyle.Exclamation, "Data Error")
                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Same path as a double-click on a source row.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Try
            EditSelectedSource()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Shows the wizard modally with the shared router object and disposes it when it closes.
    ''' </summary>
    Private Sub cmdWizard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdWizard.Click

        Dim wizFrm As frmRouterWizard = Nothing
        Try

            'Make our form and show it
            wizFrm = New frmRouterWizard()
            wizFrm.RouterObject = m_Router
            wizFrm.ShowDialog()
            wizFrm.Dispose()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Column clicks go to the destination sorter, with extra flags for the address and port
    ''' columns. m_IgnoreClicks is raised while the sort runs so any events it triggers are skipped.
    ''' </summary>
    Private Sub lvDst_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvDst.ColumnClick
        Try

            Me.m_IgnoreClicks = True
            Select Case e.Column
                Case Me.chDstAddr.Index
                    m_DstSorter.SortOnColumnClick(Me.lvDst, e.Column, False, True)
                Case Me.chDstPort.Index
                    m_DstSorter.SortOnColumnClick(Me.lvDst, e.Column, True)
                Case Else
                    m_DstSorter.SortOnColumnClick(Me.lvDst, e.Column)
            End Select

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' Same as the destination handler, for the source list. The flag matters here because a
    ''' re-sort of lvSrc could otherwise raise SelectedIndexChanged and refill the destinations
    ''' mid-sort.
    ''' </summary>
    Private Sub lvSrc_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvSrc.ColumnClick

        Try

            Me.m_IgnoreClicks = True
            Select Case e.Column
                Case Me.chSrcAddr.Index
                    m_SrcSorter.SortOnColumnClick(Me.lvSrc, e.Column, False, True)
                Case Me.chSrcPort.Index
                    m_SrcSorter.SortOnColumnClick(Me.lvSrc, e.Column, True)
                Case Else
                    m_SrcSorter.SortOnColumnClick(Me.lvSrc, e.Column)
            End Select

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.m_IgnoreClicks = False
        End Try

    End Sub

    Private Sub lvSrc_DoubleClick(sender As Object, e As EventArgs) Handles lvSrc.DoubleClick
        Try
            EditSelectedSource()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Delete key on the source list uses the same confirm-and-delete path as the Delete button.
    ''' </summary>
    Private Sub lvSrc_KeyDown(sender As Object, e As KeyEventArgs) Handles lvSrc.KeyDown
        Try
            If (e.KeyCode = Keys.Delete) Then DeleteSelectedSource()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' On a user selection change, refills the destinations and updates the Edit/Delete buttons. In
    ''' a single-line If, the statement after ':' also belongs to the If, so both calls are skipped
    ''' while the flag is set.
    ''' </summary>
    Private Sub lvSrc_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvSrc.SelectedIndexChanged

        Try

            If (Me.m_IgnoreClicks = False) Then FillDestList() : SetSelectButtons()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the warning tooltip at once on click, not only on hover. The text comes from
    ''' SetRouteWarning and is empty when there is no warning, in which case nothing is shown.
    ''' </summary>
    Private Sub pbWarning_Click(sender As Object, e As EventArgs) Handles pbWarning.Click
        Try
            Dim msg As String = Me.ToolTip1.GetToolTip(Me.pbWarning)
            If (String.IsNullOrWhiteSpace(msg) = False) Then
                Me.ToolTip1.Show(msg, Me.pbWarning)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only restyles the button. Switching views happens in the MouseClick and KeyUp handlers,
    ''' because RefreshViewControls turns AutoCheck off and Checked changes only from code.
    ''' </summary>
    Private Sub rbMulticast_CheckedChanged(sender As Object, e As EventArgs) Handles rbMulticast.CheckedChanged
        Try
            If (Me.m_IgnoreClicks = False) Then SetupViewButton(Me.rbMulticast)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Space key is the keyboard equivalent of clicking the button, since AutoCheck is off.
    ''' </summary>
    Private Sub rbMulticast_KeyUp(sender As Object, e As KeyEventArgs) Handles rbMulticast.KeyUp
        Try
            If (e.KeyCode = Keys.Space) Then Me.HandleViewClicked(sender, clsRouter.VIEW_MULTICAST)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only the left button switches the view.
    ''' </summary>
    Private Sub rbMulticast_MouseClick(sender As Object, e As MouseEventArgs) Handles rbMulticast.MouseClick
        Try
            If (e.Button = System.Windows.Forms.MouseButtons.Left) Then Me.HandleViewClicked(sender, clsRouter.VIEW_MULTICAST)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Restyle only; see the multicast handler for why the view is not switched here.
    ''' </summary>
    Private Sub rbUnicast_CheckedChanged(sender As Object, e As EventArgs) Handles rbUnicast.CheckedChanged
        Try
            If (Me.m_IgnoreClicks = False) Then SetupViewButton(Me.rbUnicast)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub rbUnicast_KeyUp(sender As Object, e As KeyEventArgs) Handles rbUnicast.KeyUp
        Try
            If (e.KeyCode = Keys.Space) Then Me.HandleViewClicked(sender, clsRouter.VIEW_UNICAST)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub rbUnicast_MouseClick(sender As Object, e As MouseEventArgs) Handles rbUnicast.MouseClick
        Try
            If (e.Button = System.Windows.Forms.MouseButtons.Left) Then Me.HandleViewClicked(sender, clsRouter.VIEW_UNICAST)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one destination row with description, address and port. Destinations are the opposite
    ''' type of the sources in the current view: in the unicast view they get a multicast
    ''' description built from address and port; in the multicast view they get a unicast
    ''' description from the address alone.
    ''' </summary>
    Private Function AddDestinationItem(ByVal OutputRec As VoipDataAccess.DataItems.dbRouterOutput) As Boolean

        Dim strDesc As String, strSeq As String

        Try

            'Get our strings
            If (m_Router.ActiveView = clsRouter.VIEW_UNICAST) Then
                strDesc = m_Router.GetMulticastDesc(OutputRec.Addr, OutputRec.Port)
            Else
                strDesc = m_Router.GetUnicastDesc(OutputRec.Addr)
            End If
            strSeq = VoipDeviceInfo.DeviceSupport.BuildIPSeq(OutputRec.Addr)

            'Add our item
            Dim x As New ListViewItem(strDesc)
            x.SubItems.Add(OutputRec.Addr)
            ' The address is the first subitem added, so chDstAddr.Index must be that column for
            ' the sequence tag used in sorting to land on the address cell.
            x.SubItems(Me.chDstAddr.Index).Tag = strSeq
            x.SubItems.Add(CType(OutputRec.Port, String))
            Me.lvDst.Items.Add(x)

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Adds one source row: description, address, port, and output-list number at column
    ''' COL_SRC_OUTPUT. The row's Name holds InputID as text, and Edit, Delete and FillDestList read
    ''' it back as an Integer.
    ''' </summary>
    Private Function AddSourceItem(ByVal InputRec As VoipDataAccess.DataItems.dbRouterInput, _
                                   ByVal MakeActive As Boolean) As Boolean

        Dim strDesc As String, strSeq As String

        Try

            'Get our description and sequence
            If (InputRec.MCast = True) Then
                strDesc = m_Router.GetMulticastDesc(InputRec.Addr, InputRec.Port)
            Else
                strDesc = m_Router.GetUnicastDesc(InputRec.Addr)
            End If

            'Add our row
            Dim x As New ListViewItem(strDesc)
            x.Name = CType(InputRec.InputID, String)
            If (InputRec.Addr = "0.0.0.0") Then
                x.SubItems.Add("")
            Else
                x.SubItems.Add(InputRec.Addr)
            End If
            strSeq = VoipDeviceInfo.DeviceSupport.BuildIPSeq(InputRec.Addr)
            x.SubItems(chSrcAddr.Index).Tag = strSeq
            x.SubItems.Add(CType(InputRec.Port, String))
            ' FillDestList and SetLinkState parse this cell back to an Integer, so it must stay
            ' numeric text.
            x.SubItems.Add(CType(InputRec.OutputList, String))
            Me.lvSrc.Items.Add(x)

            'Make it active
            If (MakeActive = True) Then
                x.Focused = True
                x.Selected = True
                x.EnsureVisible()
            End If

            'Done
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Rewrites an existing source row in place, using the same formatting rules as AddSourceItem.
    ''' It returns False without changing anything when the record or the row is Nothing, which
    ''' makes the caller do a full reload.
    ''' </summary>
    Private Function ChangeSourceItem(ByVal InputRec As VoipDataAccess.DataItems.dbRouterInput,
                                      ByVal lvItem As ListViewItem) As Boolean

        Dim strSeq As String
        Dim bRet As Boolean

        Try

            'Prime, validate
            bRet = True
            If (InputRec Is Nothing Or lvItem Is Nothing) Then bRet = False

            'Change our row
            If (bRet = True) Then
                lvItem.Name = CType(InputRec.InputID, String)
                If (InputRec.MCast = True) Then
                    lvItem.SubItems(chSrcDesc.Index).Text = m_Router.GetMulticastDesc(InputRec.Addr, InputRec.Port)
                Else
                    lvItem.SubItems(chSrcDesc.Index).Text = m_Router.GetUnicastDesc(InputRec.Addr)
                End If
                If (InputRec.Addr = "0.0.0.0") Then
                    lvItem.SubItems(chSrcAddr.Index).Text = ""
                Else
                    lvItem.SubItems(chSrcAddr.Index).Text = InputRec.Addr
                End If
                strSeq = VoipDeviceInfo.DeviceSupport.BuildIPSeq(InputRec.Addr)
                lvItem.SubItems(chSrcAddr.Index).Tag = strSeq
                lvItem.SubItems(chSrcPort.Index).Text = CType(InputRec.Port, String)
                lvItem.SubItems(COL_SRC_OUTPUT).Text = CType(InputRec.OutputList, String)
            End If

            'Done
            Return bRet

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Both sorters start on the address column, ascending. That column's subitems carry BuildIPSeq
    ''' strings in their Tag, set when rows are added.
    ''' </summary>
    Private Function CreateListSorters() As Boolean

        Try

            'Source
            Me.m_SrcSorter = New clsListViewSorter()
            m_SrcSorter.ColumnForSort = Me.chSrcAddr.Index
            m_SrcSorter.UseColumnTag = True
            m_SrcSorter.IsNumericColumn = False
            m_SrcSorter.OrderForSort = SortOrder.Ascending

            'Destination
            Me.m_DstSorter = New clsListViewSorter()
            m_DstSorter.ColumnForSort = Me.chDstAddr.Index
            m_DstSorter.UseColumnTag = True
            m_DstSorter.IsNumericColumn = False
            m_DstSorter.OrderForSort = SortOrder.Ascending

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes every input and output of the device and sets its update-required flag in one
    ''' transaction. Each step runs only if the previous one succeeded, and any failure rolls back
    ''' all of them.
    ''' </summary>
    Private Function DeleteAllRoutes() As Boolean

        Dim ErrMsg As String = "", bRet As Boolean

        Try

            'Prime
            bRet = True

            'Start a transaction
            If Not modVIPTool.dbAccess.Transaction_Begin(ErrMsg) Then
                bRet = False
            Else

                'Delete Source
                If (bRet = True) Then
                    If Not (modVIPTool.dbAccess.RouterInputs_DeleteAll(m_MacNum)) Then
                        bRet = False
                    End If
                End If

                'Delete destinations
                If (bRet = True) Then
                    If Not (modVIPTool.dbAccess.RouterOutputs_DeleteAll(m_MacNum)) Then
                        bRet = False
                    End If
                End If

                'Set update required
                If (bRet = True) Then
                    If Not (modVIPTool.dbAccess.Boxes_SetUpdateRequired(True, m_MacNum)) Then
                        bRet = False
                    End If
                End If

                'Commit or rollback transaction
                If (bRet = True) Then
                    ' The commit result becomes the return value, so a failed commit is reported
                    ' to the caller as a failed delete.
                    bRet = modVIPTool.dbAccess.Transaction_Commit()
                Else
                    modVIPTool.dbAccess.Transaction_Rollback()
                End If

            End If

            'Done
            Return bRet

        Catch ex As Exception
            bRet = False
            ' An exception after Begin also rolls back, so a partial delete is not left open.
            modVIPTool.dbAccess.Transaction_Rollback(ErrMsg)
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes the inputs of one type, then removes outputs no longer referenced by any input.
    ''' Destinations still used by inputs of the other view survive, all within one transaction.
    ''' </summary>
    Private Function DeleteAllView(ByVal MCastSource As Boolean) As Boolean

        Dim ErrMsg As String = "", bRet As Boolean

        Try

            'Prime
            bRet = True

            'Start a transaction
            If Not modVIPTool.dbAccess.Transaction_Begin(ErrMsg) Then
                bRet = False
            Else

                'Delete Sources of the specified type
                If (bRet = True) Then
                    If Not (modVIPTool.dbAccess.RouterInputs_DeleteAll(m_MacNum, MCastSource)) Then
                        bRet = False
                    End If
                End If

                'Delete unused destinations
                If (bRet = True) Then
                    If Not (modVIPTool.dbAccess.RouterOutputs_DeleteUnused(MacNum)) Then
                        bRet = False
                    End If
                End If

                'Set update required
                If (bRet = True) Then
                    If Not (modVIPTool.dbAccess.Boxes_SetUpdateRequired(True, m_MacNum)) Then
                        bRet = False
                    End If
                End If

                'Commit or rollback transaction
                If (bRet = True) Then
                    bRet = modVIPTool.dbAccess.Transaction_Commit()
                Else
                    modVIPTool.dbAccess.Transaction_Rollback()
                End If

            End If

            'Done
            Return bRet

        Catch ex As Exception
            bRet = False
            modVIPTool.dbAccess.Transaction_Rollback(ErrMsg)
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes one input and any outputs it alone used, and marks the device for update, as one
    ''' transaction.
    ''' </summary>
    Private Function DeleteRoute(ByVal InputID As Integer) As Boolean

        Dim ErrMsg As String = "", bRet As Boolean

        Try

            'Prime
            bRet = True

            'Start a transaction
            If Not modVIPTool.dbAccess.Transaction_Begin(ErrMsg) Then
                bRet = False
            Else

                'Delete source
                If (bRet = True) Then
                    If Not (modVIPTool.dbAccess.RouterInputs_Delete(m_MacNum, InputID)) Then
                        bRet = False
                    End If
                End If

                'Delete unused destinations
                If (bRet = True) Then
                    If Not (modVIPTool.dbAccess.RouterOutputs_DeleteUnused(MacNum)) Then
                        bRet = False
                    End If
                End If

                'Set update required
                If (bRet = True) Then
                    If Not (modVIPTool.dbAccess.Boxes_SetUpdateRequired(True, m_MacNum)) Then
                        bRet = False
                    End If
                End If

                'Commit or rollback transaction
                If (bRet = True) Then
                    bRet = modVIPTool.dbAccess.Transaction_Commit()
                Else
                    modVIPTool.dbAccess.Transaction_Rollback()
                End If

            End If

            'Done
            Return bRet

        Catch ex As Exception
            bRet = False
            modVIPTool.dbAccess.Transaction_Rollback(ErrMsg)
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes the first selected source after confirmation. Rows whose Name parses to an ID below
    ''' 1 are ignored. It returns True only when the database delete succeeded.
    ''' </summary>
    Private Function DeleteSelectedSource() As Boolean

        Dim bDelOK As Boolean = False
        Dim bSaveIgnore As Boolean

        Try

            'Delete
            If (Me.lvSrc.SelectedItems.Count > 0) Then

                Dim lvItem As ListViewItem = Me.lvSrc.SelectedItems(0)
                ' A Name that is not numeric throws here; the outer Catch traces it and returns
                ' False.
                Dim InputID As Integer = CType(lvItem.Name, Integer)

                If (InputID >= 1) Then
                    If (MsgBox("Delete the selected route on this device?", _
                               MsgBoxStyle.Question Or MsgBoxStyle.Critical Or MsgBoxStyle.YesNo, _
                               "Delete Route") = MsgBoxResult.Yes) Then

                        Me.Cursor = Cursors.WaitCursor
                        If (DeleteRoute(InputID) = True) Then
                            Try
                                ' Raises the flag so removing the row does not refill the
                                ' destinations midway; the Finally block refreshes everything
                                ' once, after the flag is restored.
                                bSaveIgnore = Me.m_IgnoreClicks
                                Me.m_IgnoreClicks = True
                                lvItem.Remove()
                                frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                ' If rows remain and none is selected after the removal, the
                                ' focused row, if there is one, is selected so the destination
                                ' list has a source to show.
                                If ((Me.lvSrc.Items.Count > 0) And (Me.lvSrc.SelectedItems.Count = 0) And (Me.lvSrc.FocusedItem IsNot Nothing)) Then Me.lvSrc.FocusedItem.Selected = True
                            Catch ex As Exception
                                Trace.WriteLine(ex.ToString)
                            Finally
                                ' Runs even if a UI step threw, because the database has already
                                ' changed and the lists and buttons must match it.
                                bDelOK = True
                                Me.m_IgnoreClicks = bSaveIgnore
                                Me.FillDestList()
                                Me.SetRouteWarning()
                                Me.SetCountButtons()
                                Me.SetSelectButtons()
                            End Try
                        Else
                            Me.Cursor = Cursors.Default
                            MsgBox("Unable to delete the selected route on this device.", MsgBoxStyle.Exclamation, "Data Error")
                        End If

                    End If
                End If

            End If

            'Done
            Return bDelOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return bDelOK
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Edits the first selected source in the dialog. When the dialog returns OK with the same ID,
    ''' the row is re-read and updated in place; otherwise the Finally block reloads all data.
    ''' </summary>
    Private Sub EditSelectedSource()

        Dim frm As frmRouterEdit = Nothing
        Dim InputID As Integer, NewInputID As Integer
        Dim dlgResult As DialogResult = Windows.Forms.DialogResult.None, bDidRefresh As Boolean = False
        Dim InputRec As VoipDataAccess.DataItems.dbRouterInput = Nothing, lvItem As ListViewItem

        Try

            If (Me.lvSrc.SelectedItems.Count > 0) Then
                lvItem = Me.lvSrc.SelectedItems(0)
                InputID = CType(lvItem.Name, Integer)
                If (InputID >= 1) Then

                    'Edit dialog
                    frm = New frmRouterEdit()
                    frm.RouterObject = m_Router
                    frm.InputID = InputID
                    dlgResult = frm.ShowDialog()
                    NewInputID = frm.InputID
                    frm.Dispose()

                    'Update controls
                    If (dlgResult = Windows.Forms.DialogResult.OK) Then
                        ' Example: editing ID 7 with the dialog returning 7 updates that row. If
                        ' the dialog returns a different ID, such as 12, this is skipped and the
                        ' Finally block calls LoadData.
                        If (InputID = NewInputID) Then
                            If (modVIPTool.dbAccess.RouterInputs_GetItem(Me.m_MacNum, InputID, InputRec) = True) Then
                                If (RefreshOnAddEdit(InputRec, lvItem) = True) Then bDidRefresh = True
                            End If
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            'Reload everything if update failed
            If ((dlgResult = Windows.Forms.DialogResult.OK) And (bDidRefresh = False)) Then Me.LoadData()
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the destination list for the selected source. OutputList stays -1 when nothing is
    ''' selected, which leaves the list empty, keeps the plain group title and makes SetLinkState
    ''' hide the link icon.
    ''' </summary>
    Private Function FillDestList() As Boolean

        Dim Dests As List(Of VoipDataAccess.DataItems.dbRouterOutput) = Nothing
        Dim DestRet As VoipDataAccess.DataItems.dbRouterOutput
        Dim bRet As Boolean
        Dim LinkID As Integer
        Dim OutputList As Integer

        Try

            'Initialize
            bRet = True
            LinkID = 0 : OutputList = -1
            Me.lvDst.BeginUpdate()
            Me.lvDst.Items.Clear()
            ' The sorter is detached so rows are not re-sorted one by one while they are added;
            ' SortListView reapplies it once at the end.
            Me.lvDst.ListViewItemSorter = Nothing
            Me.gbDst.Text = "Destinations"

            'Get selected destination and sequence
            If (Me.lvSrc.SelectedItems.Count > 0) Then
                With Me.lvSrc.SelectedItems(0)
                    LinkID = CType(.Name, Integer)
                    ' This cell is parsed back to an Integer. Non-numeric text throws, and the
                    ' method returns False, but the Finally block still ends the update and sets
                    ' the link state.
                    OutputList = CType(.SubItems(COL_SRC_OUTPUT).Text, Integer)
                End With
            End If

            'Get our dst list based on selected sequence
            If (OutputList >= 0) Then
                ' The group title shows the output-list number being listed, for example
                ' "Destinations - ( Link ID : 4 )".
                gbDst.Text = "Destinations - ( Link ID : " & CType(OutputList, String) & " )"
                If (modVIPTool.dbAccess.RouterOutputs_GetList(m_MacNum, OutputList, Dests) = False) Then
                    bRet = False
                Else
                    If (Dests.Count > 0) Then
                        For Each DestRet In Dests
                            If (Me.AddDestinationItem(DestRet) = False) Then bRet = False
                        Next DestRet
                    End If
                End If
            End If

            'Prepare for display
            Me.lvDst.Columns(Me.lvDst.Columns.Count - 1).Width = -2
            ' The width of -2 set on the last column just before this makes it fill the remaining
            ' width before the list is sorted.
            Me.m_DstSorter.SortListView(Me.lvDst)

            Return bRet

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            Me.lvDst.EndUpdate()
            ' Called from Finally so the link icon follows the current selection even after an
            ' error; with OutputList -1 the icon is hidden.
            SetLinkState(OutputList, LinkID)
        End Try

    End Function

    ''' <summary>
    ''' Because AutoCheck is off, the clicked button's Checked still shows the old state. The view
    ''' changes only when an unchecked button is clicked, so clicking the active view does nothing.
    ''' RefreshViewControls then sets Checked, and LoadData reloads the filtered list.
    ''' </summary>
    Private Sub HandleViewClicked(ByVal sender As Object, ByVal ViewValue As Integer)

        Try

            If (m_IgnoreClicks = False) Then
                If (sender IsNot Nothing AndAlso TypeOf sender Is RadioButton AndAlso CType(sender, RadioButton).Checked = False) Then
                    If (ViewValue = clsRouter.VIEW_UNICAST) Then
                        m_Router.ActiveView = clsRouter.VIEW_UNICAST
                    Else
                        m_Router.ActiveView = clsRouter.VIEW_MULTICAST
                    End If
                    Me.RefreshViewControls()
                    Me.LoadData()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Re-initializes the router data for the device, loads every input, and keeps only those whose
    ''' MCast flag matches the active view; for example, the multicast view lists only inputs with
    ''' MCast True. The Finally block restores the flag, then refreshes destinations, warning and
    ''' buttons once, even on failure.
    ''' </summary>
    Public Function LoadData() As Boolean

        Dim SrcList As List(Of VoipDataAccess.DataItems.dbRouterInput) = Nothing
        Dim SrcRet As VoipDataAccess.DataItems.dbRouterInput
        Dim bSavIgnore As Boolean, bRet As Boolean
        Dim bAddItem As Boolean

        Try

            'Save and set ignore clicks
            bSavIgnore = Me.m_IgnoreClicks
            Me.m_IgnoreClicks = True

            'Prime
            bRet = True
            Me.lvSrc.BeginUpdate()
            Me.lvSrc.Items.Clear()
            ' Detached so each added row is not sorted on its own; the saved sorter is reapplied
            ' after filling.
            Me.lvSrc.ListViewItemSorter = Nothing

            'Init
            If (m_Router.InitializeData(m_MacNum) = False) Then bRet = False

            'List sources
            If (modVIPTool.dbAccess.RouterInputs_GetAll(m_MacNum, SrcList) = False) Then
                bRet = False
            Else
                If (SrcList.Count > 0) Then
                    For Each SrcRet In SrcList
                        'Add item
                        bAddItem = False
                        If (SrcRet.MCast = True) Then
                            If (m_Router.ActiveView = clsRouter.VIEW_MULTICAST) Then bAddItem = True
                        Else
                            If (m_Router.ActiveView = clsRouter.VIEW_UNICAST) Then bAddItem = True
                        End If
                        If (bAddItem = True) Then
                            If (Me.AddSourceItem(SrcRet, False) = False) Then bRet = False
                        End If
                    Next SrcRet
                End If
            End If

            'Prepare for display
            Me.lvSrc.Columns(Me.lvSrc.Columns.Count - 1).Width = -2
            Me.m_SrcSorter.SortListView(Me.lvSrc)
            ' This selection happens while the flag is raised, so the handler skips it, and
            ' FillDestList in the Finally block loads that row's destinations.
            If (Me.lvSrc.Items.Count > 0) Then Me.lvSrc.Items(0).Selected = True

            'Done
            Return bRet

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' The flag is restored before the refresh calls that follow.
            Me.m_IgnoreClicks = bSavIgnore
            Me.lvSrc.EndUpdate()
            Me.FillDestList()
            Me.SetRouteWarning()
            Me.SetCountButtons()
            Me.SetSelectButtons()
        End Try

    End Function

    ''' <summary>
    ''' Adds (CurrItem Nothing) or updates one source row, then refreshes destinations, warning and
    ''' buttons. Any False makes the caller fall back to a full LoadData.
    ''' </summary>
    Private Function RefreshOnAddEdit(ByVal InputRec As VoipDataAccess.DataItems.dbRouterInput,
                                      ByVal CurrItem As ListViewItem) As Boolean
        Dim bRet As Boolean, bSavIgnore As Boolean

        Try

            'Save and set ignore clicks
            bRet = True
            bSavIgnore = Me.m_IgnoreClicks
            Me.m_IgnoreClicks = True

            'Handle new edit here
            If (CurrItem Is Nothing) Then
                If (Me.AddSourceItem(InputRec, True) = False) Then bRet = False
            Else
                If (Me.ChangeSourceItem(InputRec, CurrItem) = False) Then bRet = False
            End If

            'Prepare for display
            Me.lvSrc.Columns(Me.lvSrc.Columns.Count - 1).Width = -2
            If (Me.FillDestList() = False) Then bRet = False
            If (Me.SetRouteWarning() = False) Then bRet = False
            If (Me.SetCountButtons() = False) Then bRet = False
            If (Me.SetSelectButtons() = False) Then bRet = False

            'Done
            Return bRet

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            Me.m_IgnoreClicks = bSavIgnore
        End Try

    End Function

    ''' <summary>
    ''' Turns AutoCheck off so Checked changes only from code, then checks the button that matches
    ''' ActiveView. The Finally block restyles both buttons and clears focus.
    ''' </summary>
    Private Function RefreshViewControls() As Boolean

        Dim bSavIgnore As Boolean

        Try

            'Save and set ignore clicks
            bSavIgnore = Me.m_IgnoreClicks
            Me.m_IgnoreClicks = True

            'Init
            Me.rbMulticast.AutoCheck = False
            Me.rbUnicast.AutoCheck = False
            If (m_Router.ActiveView = clsRouter.VIEW_UNICAST) Then
                Me.rbMulticast.Checked = False
                Me.rbUnicast.Checked = True
            Else
                Me.rbUnicast.Checked = False
                Me.rbMulticast.Checked = True
            End If

            'Done
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Styling is applied here directly because the CheckedChanged handlers skip while the
            ' flag is raised.
            Me.SetupViewButton(Me.rbMulticast)
            Me.SetupViewButton(Me.rbUnicast)
            Me.ShiftFocusForView()
            Me.m_IgnoreClicks = bSavIgnore
        End Try

    End Function

    ''' <summary>
    ''' Counts come from the database for both types, not from the list, which shows only one view.
    ''' Example: 3 multicast plus 497 unicast gives 500, so Add is disabled and Delete All is
    ''' enabled.
    ''' </summary>
    Private Function SetCountButtons() As Boolean

        Try

            Dim NumMcastDest As Integer
            Dim NumUnicastDest As Integer
            Dim NumDestAll As Integer

            'Get counts
            NumMcastDest = modVIPTool.dbAccess.RouterInputs_GetCount(m_MacNum, True)
            NumUnicastDest = modVIPTool.dbAccess.RouterInputs_GetCount(m_MacNum, False)
            NumDestAll = NumMcastDest + NumUnicastDest

            'Set counts
            Me.cmdDeleteAll.Enabled = (NumDestAll > 0)
            Me.cmdAdd.Enabled = (NumDestAll < 500) 'max size of sources supported by routing sets
            ' Delete View is enabled only when the current view has at least one source.
            If (m_Router.ActiveView = clsRouter.VIEW_UNICAST) Then
                Me.cmdDeleteView.Enabled = (NumUnicastDest > 0)
            Else
                Me.cmdDeleteView.Enabled = (NumMcastDest > 0)
            End If
            ' Each view button's caption shows how many sources of that type exist, for example
            ' "Multicast to Unicast - ( 3 )".
            Me.rbMulticast.Text = String.Format("Multicast to Unicast - ( {0} )", NumMcastDest)
            Me.rbUnicast.Text = String.Format("Unicast to Multicast - ( {0} )", NumUnicastDest)

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Shows the link icon when an input other than ExcludeInputID uses the same output list. Both
    ''' a list number of 0 or more and an input ID of 1 or more are required. The Finally block sets
    ''' visibility on every path, so the icon is hidden on error.
    ''' </summary>
    Private Function SetLinkState(ByVal OutputList As Integer, ByVal ExcludeInputID As Integer) As Boolean

        Dim bLink As Boolean

        Try

            'Check map
            bLink = False
            If ((OutputList >= 0) And (ExcludeInputID >= 1)) Then
                If (modVIPTool.dbAccess.RouterInputs_OutputListUsed(Me.m_MacNum, OutputList, ExcludeInputID) = True) Then bLink = True
            End If

            'Done
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            Me.pbLink.Visible = bLink
        End Try

    End Function

    ''' <summary>
    ''' Checked only in the multicast view and only when the router reports a positive
    ''' MaxUnicastRoutes. It counts unique unicast destinations across all routes of the device; for
    ''' example, a limit of 16 with 20 defined shows the warning label, icon and a two-line tooltip.
    ''' </summary>
    Private Function SetRouteWarning() As Boolean

        Dim bShowWarn As Boolean = False
        Dim bRet As Boolean
        Dim Warn As String = String.Empty
        Dim Msg As String = String.Empty
        Dim MaxUCastVals As Integer, ActualUCastVals As Integer

        Try

            'Check for failures
            bRet = True

            'Get limit and warning message
            'Unicast: Unique List Values Across ALL routes
            If (m_Router.ActiveView = clsRouter.VIEW_MULTICAST) Then
                MaxUCastVals = m_Router.MaxUnicastRoutes
                If (MaxUCastVals > 0) Then
                    ActualUCastVals = modVIPTool.dbAccess.RouterOutputs_GetNumUnicastDests(Me.m_MacNum)
                    If (ActualUCastVals > MaxUCastVals) Then
                        Msg = "This device supports a maximum of {0} unique unicast destinations across" & vbCrLf & _
                              "all routes, but {1} are defined.  Some routes might not function properly."
                        Msg = String.Format(Msg, MaxUCastVals, ActualUCastVals)
                        Warn = String.Format("Max of {0} unique unicast destinations across all routes", MaxUCastVals)
                        bShowWarn = True
                    End If
                End If
            End If


        Catch ex As Exception
            bRet = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' Runs on every path, so switching to the unicast view or resolving the overage clears
            ' the old tooltip, label and icon, because the strings stay empty.
            Me.ToolTip1.SetToolTip(pbWarning, Msg)
            Me.ToolTip1.SetToolTip(lblWarning, Msg)
            Me.lblWarning.Text = Warn
            Me.lblWarning.Visible = bShowWarn
            Me.pbWarning.Visible = bShowWarn
        End Try

        Return bRet

    End Function

    ''' <summary>
    ''' Edit and Delete are enabled only while a source row is selected.
    ''' </summary>
    Private Function SetSelectButtons() As Boolean

        Try

            Dim NumSel As Integer

            'Get count of selected items and enable buttons
            NumSel = Me.lvSrc.SelectedItems.Count
            Me.cmdEdit.Enabled = (NumSel > 0)
            Me.cmdDelete.Enabled = (NumSel > 0)

            'Done
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Called from ScaleControl, so the warning icon matches the scaler's large or small image
    ''' choice after every scale change.
    ''' </summary>
    Private Sub SetupButtonImages()

        Try

            'Set base size
            If (m_Scaler.UseLargeImages = True) Then
                Me.pbWarning.Image = My.Resources.ErrorInfoLarge
            Else
                Me.pbWarning.Image = My.Resources.ErrorInfoSmall
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Gives the flat radio buttons their look: a lavender checked background and a white hover
    ''' background, with black text and a royal-blue border when checked, or system text and a
    ''' dark-gray border when not.
    ''' </summary>
    Private Sub SetupViewButton(ByVal rb As RadioButton)

        Try
            If (rb IsNot Nothing) Then

                'Background colors
                rb.FlatAppearance.CheckedBackColor = Color.Lavender
                rb.FlatAppearance.MouseOverBackColor = Color.White

                'Set appearance for checked/unchecked
                If (rb.Checked = True) Then
                    rb.ForeColor = Color.Black
                    rb.FlatAppearance.BorderColor = Color.RoyalBlue
                Else
                    rb.ForeColor = SystemColors.ControlText
                    rb.FlatAppearance.BorderColor = Color.DarkGray
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Clears the form's active control so neither view button keeps the focus after the view is
    ''' refreshed; any exception is ignored.
    ''' </summary>
    Private Sub ShiftFocusForView()

        Try
            Me.ActiveControl = Nothing
        Catch ex As Exception
        End Try

    End Sub

End Class
