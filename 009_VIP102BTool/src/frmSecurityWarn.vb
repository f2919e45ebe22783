' A warning dialog lists devices whose security settings conflict with the tool's current security
' state. The caller sets UseSecurity and BoxRecs before showing the form. On load, the form picks
' one of two messages from UseSecurity and fills the list view from BoxRecs, one row per device.
' Clicking a column header sorts the rows through a shared sorter, and OK closes the dialog.
Imports VoipDataAccess.DataItems


Friend Class frmSecurityWarn

    Private m_UseSecurity As Boolean    'indicates desired status of security (enabled or disabled)
    ''' <summary>
    ''' Created in Load and reused by every column click, so the sorter can keep its state between
    ''' clicks.
    ''' </summary>
    Private m_ListSorter As clsListViewSorter
    ''' <summary>
    ''' Supplied by the caller; when it is Nothing or empty, the list stays blank but the dialog
    ''' still shows.
    ''' </summary>
    Private m_BoxRecs As List(Of dbBox)

    ''' <summary>
    ''' When the form is scaled, the list view column widths are scaled by the same factor so they
    ''' keep their layout. Errors are traced, not rethrown.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            GuiScaler.ScaleListViewColumns(Me.lv1, factor)
        Catch ex As System.Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Initial sub called when the form is loaded
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub frmSecurityWarn_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.LockIcon
            m_ListSorter = New clsListViewSorter
            lblMsg.ForeColor = FAIL_COLOR

            ' UseSecurity is read only here, so it must be set before the form loads; changing it
            ' later does not update the message.
            If (Me.UseSecurity) Then
                lblMsg.Text = "Security settings in the following devices may be newer than the current tool settings.  A more recent snapshot " & _
                              "with the desired settings may need to be loaded or the settings will be replaced when devices are updated."
            Else
                lblMsg.Text = "Security settings were detected in the following devices, but security is not enabled.  " & _
                              "A valid snapshot of this system that contains the security settings should be loaded " & _
                              "or the settings will be lost when devices are updated."

            End If

            FillList()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' list of boxes the dialog is warning about
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property BoxRecs() As List(Of dbBox)
        Get
            Return m_BoxRecs
        End Get
        Set(ByVal Value As List(Of dbBox))
            m_BoxRecs = Value
        End Set
    End Property

    ''' <summary>
    ''' indicates status of security functionality in the tool (enabled or disabled)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property UseSecurity() As Boolean
        Get
            Return m_UseSecurity
        End Get
        Set(ByVal Value As Boolean)
            m_UseSecurity = Value
        End Set
    End Property

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lv1_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lv1.ColumnClick
        Try
            'sort the list
            Me.m_ListSorter.SortOnColumnClick(Me.lv1, e.Column)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' fills the list view with boxes that have security turned on
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FillList() As Boolean

        Dim lvi As ListViewItem
        Dim X As Integer
        Dim sName As String
        Dim sTypeDesc As String
        Dim TypeDict As Dictionary(Of Integer, dbDevType) = Nothing
        Dim bSuccess As Boolean
        Dim iType As Integer
        Dim bOneWayFlag As Boolean

        Try
            bSuccess = True

            Me.lv1.BeginUpdate()
            Me.lv1.Items.Clear()
            ' Removing any item comparer means the rows are not compared while they are added in
            ' BoxRecs order.
            Me.lv1.ListViewItemSorter = Nothing

            Me.lv1.FullRowSelect = True
            Me.lv1.View = View.Details
            Me.lv1.MultiSelect = False
            Me.lv1.HideSelection = True
            Me.lv1.CheckBoxes = False

            'get all current device types
            If m_BoxRecs IsNot Nothing AndAlso m_BoxRecs.Count > 0 Then
                ' The device type lookup is loaded once for the whole fill, not once per row. If
                ' it stays Nothing, every type cell is left empty.
                dbAccess.DevTypes_GetAll(TypeDict)

                For X = 0 To m_BoxRecs.Count - 1
                    sName = ""
                    sTypeDesc = ""
                    bOneWayFlag = m_BoxRecs(X).OneWayFlag
                    iType = m_BoxRecs(X).DevType

                    sName = m_BoxRecs(X).BoxName

                    ' Len returns 0 for both Nothing and an empty string, so either case falls
                    ' back to the MAC value.
                    If Len(sName) = 0 Then
                        'no name - use mac address
                        sName = m_BoxRecs(X).MacNum
                    End If

                    ' A type code missing from the dictionary still produces a row, with an empty
                    ' type cell.
                    If TypeDict IsNot Nothing AndAlso TypeDict.ContainsKey(iType) Then
                        sTypeDesc = TypeDict(iType).Description
                        sTypeDesc = DEVINFO.BuildDevTypeDesc(sTypeDesc, iType, bOneWayFlag)

                    End If

                    ' Cells are added as name, type, then secure stamp, and this order must match
                    ' the list view's column order.
                    lvi = New ListViewItem(sName)
                    lvi.SubItems.Add(sTypeDesc)
                    lvi.SubItems.Add(m_BoxRecs(X).SecureStamp)
                    Me.lv1.Items.Add(lvi)


                Next X

            End If

            ' A width of -2 sizes the last column to fill the remaining space. With no columns the
            ' index is -1, which throws, so the function returns False.
            Me.lv1.Columns(Me.lv1.Columns.Count - 1).Width = -2 'auto-size the last column


            ' Load ignores this result; failures are seen only in the trace output.
            Return bSuccess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            Return False
        Finally
            ' EndUpdate runs in Finally so it always pairs with BeginUpdate, even after an
            ' exception, and the list view redraws.
            Me.lv1.EndUpdate()
        End Try

    End Function

End Class
