' Runs the startup dialog, where the user picks a first action, a network interface and which
' known subnets are active. Load fills the subnet list from the database and the adapter combo
' from the machine's interfaces, with m_IgnoreClicks raised so the filling is not counted as user
' edits. Later check-box events set m_InfoChanged. OK turns the radio buttons into a
' StartupOptions value and stores the chosen interface ID in the registry, asking first if that
' interface is not up. For a scan it also writes the subnet states in one transaction, then sets
' SelectedOption and DialogResult for the caller to read.
Imports System.Net
Imports System.Net.NetworkInformation
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums

Imports VoipDeviceInfo

Friend Class frmStartup

    ''' <summary>
    ''' True while the code itself changes check states (during load and the toggle-all loop), so
    ''' the check handlers do not treat those changes as user edits.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    ''' <summary>
    ''' Set when a subnet's check state changes after loading; SaveActiveSubnets skips the database
    ''' while this is False and clears it after a successful save.
    ''' </summary>
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' Keeps the form's scale factor so SetupButtonImages can choose small or large refresh images.
    ''' </summary>
    Private m_Scaler As New GuiScaler

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Enums "

    Public Enum StartupOptions
        NoneSelected
        PerformScan
        EditNetworks
        NewScan
        OpenSnapshot
        AddSampleDevices
    End Enum

#End Region

#Region " Properties "

    ''' <summary>
    ''' Becomes True only when the OK path writes the interface ID to the registry successfully.
    ''' </summary>
    Public Property SavedAdapter As Boolean = False
    ''' <summary>
    ''' Stays NoneSelected on Cancel, or when OK is aborted by a declined prompt.
    ''' </summary>
    Public Property SelectedOption As StartupOptions = StartupOptions.NoneSelected

#End Region

#Region " GUI Scaling "

    ''' <summary>
    ''' Runs when the form is scaled for DPI. The base scaling comes first, then the factor is
    ''' recorded so UseLargeImages reflects it, then the refresh image is swapped and the list
    ''' columns get the same factor.
    ''' </summary>
    Protected Overrides Sub ScaleControl(factor As System.Drawing.SizeF, specified As System.Windows.Forms.BoundsSpecified)
        Try

            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)

            SetupButtonImages()
            GuiScaler.ScaleListViewColumns(lv1, factor)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Form Events "

    ''' <summary>
    ''' Resets both output properties so a reused instance starts fresh. The Finally clears
    ''' m_InfoChanged even if a fill fails, so opening the dialog never counts as a change.
    ''' </summary>
    Private Sub frmStartup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            m_IgnoreClicks = True

            Me.Icon = My.Resources.BoxGray
            Me.Text = WhoAmITitle

            SavedAdapter = False
            SelectedOption = StartupOptions.NoneSelected

            FillSubnetBox()
            FillInterfaceList()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
            m_InfoChanged = False
        End Try
    End Sub

    Private Sub frmStartup_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Try

            'remember not to show this dialog again
            If chkHide.Checked Then SaveBoolToReg(REG_KEY_STARTSCREEN, False)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Try
            ' Leaves SavedAdapter as it is; setting DialogResult is what closes the modal dialog.
            SelectedOption = StartupOptions.NoneSelected
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Nothing is saved and the dialog stays open when a prompt is declined. Only a full pass sets
    ''' SelectedOption and DialogResult.OK.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        Try
            Dim TestName As String
            Dim TestID As String
            Dim TestDesc As String
            Dim FoundSel As Boolean
            Dim CanContinue As Boolean = True
            Dim SetOpt As StartupOptions

            'check the selected option
            If rbScan.Checked Then
                SetOpt = StartupOptions.PerformScan
            ElseIf rbNetworks.Checked Then
                SetOpt = StartupOptions.EditNetworks
            ElseIf rbNew.Checked Then
                SetOpt = StartupOptions.NewScan
            ElseIf rbOpen.Checked Then
                SetOpt = StartupOptions.OpenSnapshot
            ElseIf rbSample.Checked Then
                SetOpt = StartupOptions.AddSampleDevices
            Else
                SetOpt = StartupOptions.NoneSelected
            End If

            'save the network if there is a selected option
            If cboAdapter.SelectedItem IsNot Nothing Then
                With CType(cboAdapter.SelectedItem, clsItemForStrList)
                    TestDesc = .ItemDesc
                    TestID = .ItemVal
                End With

                If Not String.IsNullOrWhiteSpace(TestID) Then

                    'make sure the selected interface is active
                    If clsNetInterface.GetInterfaceStatus(TestID) <> OperationalStatus.Up Then

                        'bad - no connection
                        FoundSel = True

                        'for the combo options, you don't need a current connection
                        ' make sure you are not back in the same network
                        TestName = GetStringFromReg(REG_KEY_NETWORK_INTERFACE, "")
                        ' For OpenSnapshot or AddSampleDevices, the inactive-interface warning is
                        ' skipped when the selected ID equals the one already in the registry. For
                        ' example, with saved "X" and selected "X", opening a snapshot gives no
                        ' prompt. Every other option prompts whenever the interface is not Up.
                        If (SetOpt = StartupOptions.OpenSnapshot Or SetOpt = StartupOptions.AddSampleDevices) AndAlso StrComp(TestName, TestID, CompareMethod.Binary) = 0 Then FoundSel = False

                        If FoundSel Then
                            ' DefaultButton2 makes No the default answer. No leaves CanContinue
                            ' False, so the interface is not saved and the dialog stays open.
                            CanContinue = (MsgBox("The selected network interface is not currently active.  Do you want to continue using this interface?" & vbNewLine & vbNewLine & TestDesc, _
                                             MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Network Error") = MsgBoxResult.Yes)
                        End If

                    End If

                    'save the interface if possible
                    If CanContinue Then
                        ' A failed registry write leaves SavedAdapter False but does not stop the
                        ' dialog from continuing.
                        If SaveStringToReg(REG_KEY_NETWORK_INTERFACE, TestID) Then SavedAdapter = True
                    End If

                End If
            End If

            'save the new settings
            If CanContinue Then

                'save any enable states
                If SetOpt = StartupOptions.PerformScan Then
                    ' Subnet active states are written only for PerformScan; the user may still go
                    ' on if the write fails.
                    If Not SaveActiveSubnets() Then
                        If MsgBox("The settings could not be saved.  Do you want to continue?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "Data Error") <> MsgBoxResult.Yes Then
                            CanContinue = False
                        End If
                    End If
                End If
            End If

            'finalize it
            If CanContinue Then
                SelectedOption = SetOpt
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdRefresh_Click(sender As Object, e As EventArgs) Handles cmdRefresh.Click
        Try
            Me.Cursor = Windows.Forms.Cursors.WaitCursor

            ' Rebuilds the combo, which selects the current or first active interface again and
            ' drops the user's previous choice.
            FillInterfaceList()
            Threading.Thread.Sleep(200)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' The guard matters because FillSubnetBox sets chkToggle.Checked while m_IgnoreClicks is True;
    ''' without it, loading would rewrite every item. m_InfoChanged is set here only for items whose
    ''' state really flips, since the flag suppresses lv1_ItemChecked during the loop.
    ''' </summary>
    Private Sub chkToggle_CheckedChanged(sender As Object, e As EventArgs) Handles chkToggle.CheckedChanged
        If Not m_IgnoreClicks Then
            Try
                m_IgnoreClicks = True
                lv1.BeginUpdate()

                Dim NewValue As Boolean = chkToggle.Checked
                For Each item As ListViewItem In lv1.Items
                    If item.Checked <> NewValue Then
                        item.Checked = NewValue
                        m_InfoChanged = True
                    End If
                Next

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            Finally
                lv1.EndUpdate()
                m_IgnoreClicks = False
            End Try
        End If
    End Sub

    Private Sub lv1_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles lv1.ItemChecked
        Try
            If Not m_IgnoreClicks Then
                m_InfoChanged = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lv1_LostFocus(sender As Object, e As EventArgs) Handles lv1.LostFocus
        Try
            ' Clears the selection highlight so only the check boxes show state when the list is
            ' not focused.
            lv1.SelectedItems.Clear()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Local Methods "

    ''' <summary>
    ''' Each item's Name holds the SubnetID as text, which SaveActiveSubnets reads back with CInt.
    ''' chkToggle ends checked only when the query succeeds, returns rows and every subnet is
    ''' active; an empty or failed query unchecks it. Returns False on a failed query or exception.
    ''' </summary>
    Private Function FillSubnetBox() As Boolean
        Dim AllBoxesChecked As Boolean = True
        Dim thisOption As ListViewItem
        Dim RetList As List(Of dbSubnet) = Nothing
        Dim Tag As String
        Dim tmpVal As Integer
        Dim SortType As SubnetSortTypes
        Dim res As Boolean = True

        Try

            'set up the list
            lv1.BeginUpdate()
            lv1.Items.Clear()
            lv1.HeaderStyle = ColumnHeaderStyle.None

            'add any subnets that we know of
            tmpVal = CInt(Val(GetStringFromReg(REG_KEY_SUBNET_SORT, REG_DEF_SUBNET_SORT)))
            SortType = CType(tmpVal, SubnetSortTypes)
            If dbAccess.Subnets_GetAll(RetList, False, SortType) Then

                'anything?
                If RetList.Count = 0 Then
                    AllBoxesChecked = False
                Else

                    'add each item
                    For Each RetItem As dbSubnet In RetList
                        Tag = CStr(RetItem.SubnetID)
                        thisOption = New ListViewItem(RetItem.ToString)
                        thisOption.Name = Tag
                        thisOption.Checked = RetItem.Active
                        lv1.Items.Add(thisOption)

                        'make sure all boxes are checked
                        If Not RetItem.Active Then AllBoxesChecked = False
                    Next
                End If

            Else
                res = False
                AllBoxesChecked = False
            End If


        Catch ex As Exception
            res = False
            Trace.WriteLine(ex.ToString)
        Finally
            lv1.EndUpdate()
            ResizeList()

            chkToggle.Checked = AllBoxesChecked
            m_InfoChanged = False
        End Try

        'done
        Return res
    End Function

    ''' <summary>
    ''' Chooses the default selection in this order: the interface that GetCurrentInterface reports,
    ''' else the first one whose status is Up, else index 0. With three adapters where the second is
    ''' Up and the third is current, the second is picked first and then replaced by the third, so
    ''' index 2 is selected. Returns False only if an exception occurs.
    ''' </summary>
    Private Function FillInterfaceList() As Boolean
        Dim res As Boolean
        Dim comboText As String
        Dim newItem As Integer
        Dim defaultInterface As Integer = -1

        Dim GoodItemFound As Boolean
        Dim AllNets As New List(Of clsNetInterface)
        Dim CurrentNetChecked As clsNetInterface

        Try
            defaultInterface = -1
            GoodItemFound = False

            cboAdapter.BeginUpdate()
            cboAdapter.Items.Clear()

            'get the list of active network interfaces
            AllNets = clsNetInterface.GetAllInterfaces()
            CurrentNetChecked = clsNetInterface.GetCurrentInterface()

            For Each nic As clsNetInterface In AllNets

                'set up the tool text
                comboText = nic.MainDesc
                ' The IP is appended in parentheses unless it is missing or IPAddress.Any.
                If nic.IPAddr IsNot Nothing AndAlso nic.IPAddr IsNot IPAddress.Any Then
                    comboText &= " - ( " & nic.IPAddr.ToString & " )"
                End If

                'add the adapter to the list
                newItem = cboAdapter.Items.Add(New clsItemForStrList(nic.ID, comboText))

                'is this the selected active interface?
                If Not GoodItemFound Then
                    If CurrentNetChecked IsNot Nothing AndAlso _
                      StrComp(CurrentNetChecked.ID, nic.ID, CompareMethod.Binary) = 0 Then
                        defaultInterface = newItem
                        GoodItemFound = True
                    End If

                    'is this the first active interface?
                    If Not GoodItemFound And defaultInterface < 0 AndAlso nic.Status = OperationalStatus.Up Then
                        defaultInterface = newItem
                    End If
                End If
            Next

            'connect to a random interface if no interfaces exist
            If cboAdapter.Items.Count = 0 Then
                ' The placeholder has an empty ID, so cmdOK_Click skips the interface check and
                ' the registry write when it is chosen.
                defaultInterface = 0
                cboAdapter.Items.Add(New clsItemForStrList("", "Any Available Network Interface"))
            End If
            res = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            res = False
        Finally

            'force a valid selection if possible
            If cboAdapter.Items.Count > 0 Then
                ' Math.Max turns -1 (no current interface and none Up) into 0, so the first item
                ' is selected. This runs in Finally, so a partial list left by an exception still
                ' gets a selection.
                defaultInterface = Math.Max(defaultInterface, 0)
                If defaultInterface < cboAdapter.Items.Count Then
                    cboAdapter.SelectedIndex = defaultInterface
                End If
            End If

            cboAdapter.EndUpdate()
        End Try

        'done
        Return res
    End Function

    Private Sub ResizeList()
        Try
            ' -2 is the ListView width setting that sizes the column to its header, which for the
            ' last column fills the remaining width; the column is then narrowed by 4 pixels.
            lv1.Columns(0).Width = -2
            lv1.Columns(0).Width -= 4
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns hasSaved, not res. It is True without touching the database when nothing changed or
    ''' the list is empty; otherwise it holds the commit result. The first failed row ends the loop
    ''' and rolls back every write. If any row really changed, the main form's subnet lookup is
    ''' cleared and its display refreshed. m_InfoChanged is cleared only on success, so a retry
    ''' rewrites all rows.
    ''' </summary>
    Private Function SaveActiveSubnets() As Boolean
        Dim res As Boolean
        Dim id As Integer
        Dim checked As Boolean
        Dim hasSaved As Boolean
        Dim hasChange As Boolean
        Dim anyChange As Boolean
        Dim tid As String = ""

        Try

            'default the return value
            res = True
            hasSaved = False

            'if nothing has changed then that's fine
            If Not m_InfoChanged Then
                hasSaved = True
            ElseIf lv1.Items.Count = 0 Then
                hasSaved = True
            Else

                'set up as a transaction just in case something somehow goes wrong
                Me.Cursor = Windows.Forms.Cursors.WaitCursor
                If Not dbAccess.Transaction_Begin(tid) Then
                    res = False
                Else

                    'save each item in the list individually
                    For Each itm As ListViewItem In lv1.Items
                        ' Name was set to the SubnetID by FillSubnetBox.
                        id = CInt(itm.Name)
                        checked = itm.Checked

                        'make sure it really happened
                        If Not dbAccess.Subnets_SetActiveState(id, checked, hasChange) Then
                            res = False
                            Exit For
                        Else
                            ' hasChange tells whether the row's stored state actually differed, so
                            ' the main form is refreshed only for real changes.
                            If hasChange Then anyChange = True
                        End If
                    Next

                    'must commit or roll back the transaction
                    If res = False Then
                        dbAccess.Transaction_Rollback()
                    Else
                        hasSaved = dbAccess.Transaction_Commit
                        If anyChange Then
                            frmMaine.DefInstance.ClearSubnetLookup()
                            frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
                        End If
                    End If
                End If
            End If


        Catch ex As Exception
            res = False
            ' Rolls back using the ID from Transaction_Begin, which is still empty if the
            ' exception came before the transaction started.
            dbAccess.Transaction_Rollback(tid)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Windows.Forms.Cursors.Default
            If hasSaved Then m_InfoChanged = False
        End Try

        'done
        Return hasSaved
    End Function

    ''' <summary>
    ''' Called from ScaleControl after the factor is updated, so the image matches the current
    ''' scale.
    ''' </summary>
    Private Sub SetupButtonImages()
        Try

            'set the refresh button
            If m_Scaler.UseLargeImages Then
                cmdRefresh.Image = My.Resources.VertRefreshLarge
            Else
                cmdRefresh.Image = My.Resources.VertRefreshSmall
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

End Class
