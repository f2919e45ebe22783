''' <summary>
''' Lists devices that the data layer reports as advertising feature definitions. It shows every
''' such device, or only the one whose MAC is in MacNum before the form loads. A second list shows
''' the selected device's feature groups, tags and values. On load, the conflict-check option is
''' read from the registry and the device list is built once; the first row, if any, is then
''' selected, which fills the details list through the selection event. SetFormState sets the
''' message label from whether any rows exist. Closing stores the option and runs modVIPTool's
''' feature-conflict check, and errors go to Trace only.
''' </summary>
Friend Class frmFeatureDefs

    ''' <summary>
    ''' An empty or whitespace value means all-devices mode. It must be set before Load, because
    ''' FillDeviceList only runs there.
    ''' </summary>
    Private m_MacNum As String = ""
    ''' <summary>
    ''' Each list has its own sorter, so each keeps its own sort column and order.
    ''' </summary>
    Private DeviceSorter As clsListViewSorter
    Private DetailSorter As clsListViewSorter

    ''' <summary>
    ''' Scales the list view column widths by the same factor as the form.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            GuiScaler.ScaleListViewColumns(Me.lvDevices, factor)
            GuiScaler.ScaleListViewColumns(Me.lvDetails, factor)
        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
        End Try
    End Sub

    Private Sub frmFeatureDefs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.BoxGray

            ' Both sorters are created before FillDeviceList, which calls
            ' DeviceSorter.SortListView.
            DeviceSorter = New clsListViewSorter
            DetailSorter = New clsListViewSorter

            'load any saved settings
            Me.chkConflicts.Checked = GetBoolFromReg(REG_KEY_FEATURE_CONFLICTS, REG_DEF_FEATURE_CONFLICTS)
            Call FillDeviceList()
        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
        End Try
    End Sub

    Private Sub frmFeatureDefs_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Try
            'store settings
            Call SaveBoolToReg(REG_KEY_FEATURE_CONFLICTS, Me.chkConflicts.Checked)
            ' This runs after the checkbox value has been stored.
            Call modVIPTool.CheckForFeatureConflicts()
        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Changing this after Load does not rebuild the list.
    ''' </summary>
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal value As String)
            m_MacNum = value
        End Set
    End Property

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            Me.Close()
        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
        End Try
    End Sub

    Private Sub lvDetails_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvDetails.ColumnClick
        Try
            Call Me.DetailSorter.SortOnColumnClick(Me.lvDetails, e.Column)
        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
        End Try
    End Sub

    Private Sub lvDevices_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvDevices.ColumnClick
        Try
            ' The address column gets a separate call with extra arguments. Its subitems carry the
            ' BuildIPSeq value as their Tag, set in FillDeviceList.
            If Me.chAddr.Index = e.Column Then
                Call Me.DeviceSorter.SortOnColumnClick(Me.lvDevices, e.Column, False, True)
            Else
                Call Me.DeviceSorter.SortOnColumnClick(Me.lvDevices, e.Column)
            End If
        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
        End Try
    End Sub

    Private Sub lvDevices_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvDevices.SelectedIndexChanged
        Try
            Dim lAddr As String
            Dim oFeatDef As VoipDeviceInfo.FeatureDef
            Dim lvItem As ListViewItem
            Dim oList As List(Of VoipDeviceInfo.FeatureDef) = Nothing

            ' EndUpdate is in the Finally block, so painting resumes even if the query throws.
            Me.lvDetails.BeginUpdate()
            ' The sorter is detached while rows are added, so they are not re-sorted on each Add;
            ' the list is sorted once at the end.
            Me.lvDetails.ListViewItemSorter = Nothing
            Me.lvDetails.Items.Clear()

            If Me.lvDevices.SelectedItems.Count > 0 Then
                ' The item's Name holds the MAC (set in FillDeviceList), while its text is the
                ' display name.
                lAddr = Me.lvDevices.SelectedItems(0).Name
                ' If the query fails, the details list stays empty.
                If modVIPTool.dbAccess.FeatureDefs_GetForDevice(lAddr, oList) Then
                    For Each oFeatDef In oList
                        lvItem = New ListViewItem(oFeatDef.GroupTag)
                        lvItem.SubItems.Add(oFeatDef.FeatTag)
                        lvItem.SubItems.Add(oFeatDef.FeatValue)
                        Me.lvDetails.Items.Add(lvItem)
                    Next
                End If
            End If

            ' A width of -2 makes the list view size the Value column to its contents or header.
            Me.lvDetails.Columns(Me.chValue.Index).Width = -2
            ' Every new selection resets the details sort to category ascending, discarding any
            ' column the user clicked earlier.
            Me.DetailSorter.ColumnForSort = Me.chCategory.Index
            Me.DetailSorter.OrderForSort = System.Windows.Forms.SortOrder.Ascending
            Call Me.DetailSorter.SortListView(Me.lvDetails)
        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
        Finally
            Me.lvDetails.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Returns False if any query or row failed, but still shows every row it could build.
    ''' </summary>
    Private Function FillDeviceList() As Boolean

        Dim bRes As Boolean
        Dim sMacNum As String
        Dim sIPAddr As String
        Dim sIPSeq As String
        Dim sDeviceName As String
        Dim sTypeDesc As String
        Dim nDevType As Integer
        Dim sVersion As String
        Dim oVersion As Version
        Dim oListItem As ListViewItem
        Dim oBox As VoipDataAccess.DataItems.dbBox = Nothing
        Dim oBoxConditions As VoipDataAccess.DataSupport.BoxConditions
        Dim hsForMacs As HashSet(Of String) = Nothing
        Dim dicBoxes As Dictionary(Of String, VoipDataAccess.DataItems.dbBox) = Nothing
        Dim dicDevTypes As Dictionary(Of Integer, VoipDataAccess.DataItems.dbDevType) = Nothing

        Try
            bRes = True
            Me.lvDevices.BeginUpdate()
            Me.lvDevices.ListViewItemSorter = Nothing
            Me.lvDevices.Items.Clear()

            'get the data
            If String.IsNullOrWhiteSpace(m_MacNum) Then
                ' In all-devices mode, a failed query leaves hsForMacs as Nothing, so no rows are
                ' built.
                If Not modVIPTool.dbAccess.FeatureDefs_GetAllDevices(hsForMacs) Then bRes = False
            Else
                ' In single-device mode, a device with no definitions leaves the list empty, which
                ' SetFormState reports as no unrecognized features.
                If modVIPTool.dbAccess.FeatureDefs_Exists(m_MacNum) Then
                    hsForMacs = New HashSet(Of String)
                    hsForMacs.Add(m_MacNum)
                End If
            End If

            If hsForMacs IsNot Nothing AndAlso hsForMacs.Count > 0 Then

                ' Several MACs are loaded with one filtered query; a single MAC uses the item
                ' lookup instead.
                If hsForMacs.Count > 1 Then
                    oBoxConditions = New VoipDataAccess.DataSupport.BoxConditions
                    oBoxConditions.SelectedMacs = hsForMacs
                    If Not modVIPTool.dbAccess.Boxes_GetAll(dicBoxes, oBoxConditions) Then bRes = False
                Else 'just one--optimize specific query
                    If Not modVIPTool.dbAccess.Boxes_GetItem(oBox, hsForMacs.Single) Then
                        bRes = False
                    ElseIf oBox IsNot Nothing Then
                        dicBoxes = New Dictionary(Of String, VoipDataAccess.DataItems.dbBox)
                        dicBoxes.Add(oBox.MacNum, oBox)
                    End If
                End If
                ' A failure here does not stop the rows; they just get blank type descriptions.
                If Not modVIPTool.dbAccess.DevTypes_GetAll(dicDevTypes) Then bRes = False

                For Each sMacNum In hsForMacs
                    ' Each row has its own handler, so one bad record marks the result False
                    ' without skipping the others.
                    Try
                        If Not String.IsNullOrWhiteSpace(sMacNum) Then

                            ' The fields are reset so values from the previous MAC do not carry
                            ' into a device with no box record.
                            oBox = Nothing
                            sIPAddr = String.Empty
                            sIPSeq = String.Empty
                            sDeviceName = String.Empty
                            sTypeDesc = String.Empty
                            sVersion = String.Empty
                            If dicBoxes IsNot Nothing AndAlso dicBoxes.ContainsKey(sMacNum) Then
                                oBox = dicBoxes.Item(sMacNum)
                                sDeviceName = oBox.BoxName
                                nDevType = oBox.DevType
                                sIPAddr = oBox.IPAddr
                                sIPSeq = VoipDeviceInfo.DeviceSupport.BuildIPSeq(sIPAddr)
                                oVersion = oBox.GetVersion
                                sVersion = modVIPTool.DEVINFO.FixSoftwareRev(oVersion, oBox.StartupRev, nDevType)
                                If dicDevTypes IsNot Nothing AndAlso dicDevTypes.ContainsKey(nDevType) Then
                                    sTypeDesc = dicDevTypes.Item(nDevType).Description
                                    sTypeDesc = modVIPTool.DEVINFO.BuildDevTypeDesc(sTypeDesc, nDevType, oBox.OneWayFlag)
                                End If
                            End If

                            ' Falls back to the MAC when there is no box or no name.
                            If String.IsNullOrWhiteSpace(sDeviceName) Then sDeviceName = sMacNum
                            oListItem = New ListViewItem(sDeviceName)
                            oListItem.Name = sMacNum
                            oListItem.SubItems.Add(sIPAddr)
                            ' This relies on chAddr being column 1, since the IP address is the
                            ' second cell and at this point only cells 0 and 1 exist.
                            oListItem.SubItems(Me.chAddr.Index).Tag = sIPSeq
                            oListItem.SubItems.Add(sTypeDesc)
                            oListItem.SubItems.Add(sVersion)
                            Me.lvDevices.Items.Add(oListItem)

                        End If
                    Catch exp As Exception
                        bRes = False
                        Trace.WriteLine(exp.ToString())
                    End Try
                Next
            End If
            Me.lvDevices.Columns(Me.chVersion.Index).Width = -2
            Call Me.DeviceSorter.SortListView(Me.lvDevices)

            ' Selecting the first row raises SelectedIndexChanged, which fills the details list
            ' for that device.
            If Me.lvDevices.Items.Count > 0 Then
                Me.lvDevices.EndUpdate()
                Me.lvDevices.Items(0).Selected = True
            End If

        Catch exp As Exception
            bRes = False
            Trace.WriteLine(exp.ToString())
        Finally
            Me.lvDevices.EndUpdate()
            ' Runs on success or failure, so the label matches whatever rows were added.
            Call SetFormState()
        End Try

        Return bRes

    End Function

    Private Function SetFormState() As Boolean

        Dim bRes As Boolean
        Dim bHasData As Boolean
        Dim sMsg As String
        Dim sTempSingle As String

        Try
            bHasData = (Me.lvDevices.Items.Count > 0)
            ' Finding devices is the warning case, so a non-empty list gets FAIL_COLOR and an
            ' empty one gets GOOD_COLOR.
            Me.lblMsg.ForeColor = If(bHasData, FAIL_COLOR, GOOD_COLOR)

            sTempSingle = "No unrecognized features were detected {0}."
            sMsg = "{0} advertising features that are not recognized by the current version of the tool.  " &
                "Performing data updates might result in a loss of programming.  Please obtain the latest tool and rescan as necessary."

            ' For example, all-devices mode with two rows gives "The following devices are
            ' advertising features…". Single-device mode with no rows gives "No unrecognized
            ' features were detected on this device."
            If String.IsNullOrWhiteSpace(m_MacNum) Then
                If bHasData Then
                    Me.lblMsg.Text = String.Format(sMsg, "The following devices are")
                Else
                    Me.lblMsg.Text = String.Format(sTempSingle, "at this time")
                End If
            Else
                If bHasData Then
                    Me.lblMsg.Text = String.Format(sMsg, "This device is")
                Else
                    Me.lblMsg.Text = String.Format(sTempSingle, "on this device")
                End If
            End If

            bRes = True
        Catch exp As Exception
            Trace.WriteLine(exp.ToString())
            bRes = False
        End Try

        Return bRes

    End Function

End Class
