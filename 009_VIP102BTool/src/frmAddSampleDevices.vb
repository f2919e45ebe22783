' Lets the user request a number of sample devices for each model and then adds them to the
' database in one batch, using generated MAC addresses and free IP addresses from a chosen subnet.
' Model rows are held as SampleItem objects in a BindingList bound to the grid, and the view combo
' filters them by category. The Add button checks the quantities, and the subnet when needed, then
' runs AddAllDevices on a delegate thread, which calls AddSingleDevice once for each device. When
' the batch ends, AddComplete posts the result and the form stays locked until Continue resets it.
' The m_AreAdding, m_AddComplete and m_StopPressed flags gate the buttons, the closing of the form
' and the worker loop.
Imports System.ComponentModel
Imports Nortavio.Common
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums


'********************************************************************************************************
'*                                                                                                      *
'*   frmAddSampleDevices                                                                                *
'*                                                                                                      *
'*   This form allows for the addition of sample devices of various types.                              *
'*                                                                                                      *
'********************************************************************************************************
Partial Friend Class frmAddSampleDevices
    ''' <summary>
    ''' View value that turns off category filtering; FillViewBox only adds categories whose ID is
    ''' above this value, so no real category can share it.
    ''' </summary>
    Private Const VIEW_ALL As Integer = 0
    ''' <summary>
    ''' Index of the Quantity column, which SetupGrid adds first; the key handlers and the read-only
    ''' switching depend on that column order.
    ''' </summary>
    Private Const COL_QUAN As Integer = 0
    ''' <summary>
    ''' Shared, so the category chosen in one instance of the form is selected again the next time
    ''' the form is loaded.
    ''' </summary>
    Private Shared m_LastView As Integer = 0
    ''' <summary>
    ''' Set only when a batch ends with at least one device written; callers read it through
    ''' AnyAdded after the form closes.
    ''' </summary>
    Private m_AnyAdded As Boolean
    ''' <summary>
    ''' True from the start of an add until Continue calls SetEnvironmentNormal, so the edit, new,
    ''' ignored and key handlers stay inert even after the worker has finished.
    ''' </summary>
    Private m_AreAdding As Boolean
    ''' <summary>
    ''' Set by SetEnvironmentAddStop once the worker is done; together with m_AreAdding it decides
    ''' whether Close and the closing event may proceed.
    ''' </summary>
    Private m_AddComplete As Boolean
    ''' <summary>
    ''' Written by the Stop button on the UI thread and checked by the worker before each device, so
    ''' a device already in progress still finishes.
    ''' </summary>
    Private m_StopPressed As Boolean
    Private m_Scaler As New GuiScaler
    Private m_Source As BindingSource
    ''' <summary>
    ''' Rows bound to the grid through m_Source; the worker thread walks this same list, which is
    ''' why the grid is made read-only while adding.
    ''' </summary>
    Private m_Items As BindingList(Of SampleItem)
    ''' <summary>
    ''' IP addresses skipped during the last add because they were used only by ignored devices;
    ''' shown through cmdIgnored and cleared whenever the subnet changes or a batch ends without
    ''' needing more IPs.
    ''' </summary>
    Private m_IgnoredOnlyIPS As List(Of String)
    ''' <summary>
    ''' Cache of every model record; it is loaded only when empty, so changing the view filters it
    ''' again without a new database read.
    ''' </summary>
    Private m_AllItems As List(Of dbModelInfo) = Nothing
    ''' <summary>
    ''' Lets AddAllDevices run through BeginInvoke; the two ByRef flags are returned to AddComplete
    ''' through EndInvoke.
    ''' </summary>
    Private Delegate Function AddAllDevicesDelegate(ByVal SubnetRec As dbSubnet, _
                                                    ByRef CommitFail As Boolean, ByRef NeedMoreIP As Boolean) As Boolean
    ''' <summary>
    ''' Delegates used to marshal UI updates back onto the form's thread when the worker or its
    ''' callback calls these methods.
    ''' </summary>
    Private Delegate Sub SetEnvAddStopDelegate()
    Private Delegate Sub SetIgnoredButtonDelegate()
    Private Delegate Sub UpdateMsgTextDelegate(ByVal MsgText As String, ByVal MsgColor As Color)

    '-----------------------------------------------------
    '--- CLASS TO HOLD ONE ROW OF SAMPLE ITEMS ---------
    '-----------------------------------------------------
    Private Class SampleItem
        Implements INotifyPropertyChanged
        ''' <summary>
        ''' One grid row per model. Quantity is held to the range 0 to MAX_QUANTITY, and the
        ''' column's input length is taken from the digit count of this value.
        ''' </summary>
        Public Const MAX_QUANTITY As Integer = 999
        Private m_Quantity As Integer = 0
        Private m_TotalAdded As Integer = 0

        '--- Constructor ---
        Public Sub New()
            ' Leaves every numeric field at zero and every string empty until FillDataSource
            ' copies the model record in.
            ModelID = 0
            Description = ""
            Model = ""
            DevType = 0
            Channels = 0
            InputChannels = 0
            Inputs = 0
            Relays = 0
            VirtRelays = 0
            AuxInputs = 0
            SerialPorts = 0
        End Sub

        '--- Required For Binding ---
        Public Property ModelID As Integer
        ''' <summary>
        ''' These values are copied from the model record in FillDataSource and read again in
        ''' AddAllDevices to build each device's record.
        ''' </summary>
        Public Property Description As String
        Public Property Model As String
        Public Property DevType As Integer
        Public Property Channels As Integer
        Public Property InputChannels As Integer
        Public Property Inputs As Integer
        Public Property Relays As Integer
        Public Property VirtRelays As Integer
        Public Property AuxInputs As Integer
        Public Property SerialPorts As Integer

        '--- Event Implemented As Per Interface ---
        Public Event PropertyChanged As PropertyChangedEventHandler _
            Implements INotifyPropertyChanged.PropertyChanged

        '--- Quantity Property ---
        Public Property Quantity() As Integer
            Get
                Return m_Quantity
            End Get
            Set(ByVal value As Integer)

                '--- Only Allow Specific Integer Values ---
                If (value < 0) Then
                    ' Out-of-range values are clamped rather than rejected, for example -5 becomes
                    ' 0 and 1500 becomes 999.
                    value = 0
                ElseIf (value > SampleItem.MAX_QUANTITY) Then
                    value = SampleItem.MAX_QUANTITY
                End If

                '--- Set The Value ---
                If (m_Quantity <> value) Then
                    ' The grid column is bound to QuantityStr and not Quantity, so the change
                    ' notice names QuantityStr to make the cell redraw.
                    m_Quantity = value
                    NotifyPropertyChanged("QuantityStr")
                End If
            End Set
        End Property

        '--- QuantityStr Property ---
        Public Property QuantityStr() As String
            Get
                ' A zero quantity shows as an empty cell, so only rows the user filled in display
                ' a number.
                If (m_Quantity > 0) Then
                    Return m_Quantity
                End If
                Return String.Empty
            End Get
            Set(ByVal value As String)
                ' Any input that fails, whether blank, non-digit text or a number too large for
                ' CInt, leaves Num at 0, and the Finally block still assigns it; for example "  42
                ' " gives 42 and "4a" gives 0.
                Dim Num As Integer = 0

                '--- Get The Value ---
                Try
                    value = Trim(value)
                    ' IsDigitString is applied only after trimming, so leading and trailing spaces
                    ' are accepted but inner ones make the value 0.
                    If ((value.Length > 0) AndAlso IsDigitString(value)) Then
                        Num = CInt(value)
                    End If

                Catch ex As Exception
                Finally

                    '--- Set The Value ---
                    Quantity = Num
                End Try
            End Set
        End Property

        '--- TotalAdded Property ---
        Public Property TotalAdded As Integer
            Get
                Return m_TotalAdded
            End Get
            Set(ByVal value As Integer)

                '--- Only Allow Non-Negative Integer Values ---
                If (value < 0) Then
                    ' Negative counts become 0; the worker only raises the count by one per
                    ' successful device, and the reset paths set it back to 0.
                    value = 0
                End If

                '--- Set The Value ---
                If (m_TotalAdded <> value) Then
                    m_TotalAdded = value
                    NotifyPropertyChanged("TotalAdded")
                End If
            End Set
        End Property

        '--- Send Property Changed Notifications ---
        Private Sub NotifyPropertyChanged(ByVal PropertyName As String)
            ' Exceptions thrown by listeners are traced and swallowed, so a failing binding cannot
            ' break the Quantity or TotalAdded setter that raised the event.
            Try
                '--- Send Notification To Any Listeners ---
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
        End Sub
    End Class

    '****************************************************************************************************
    '*                                                                                                  *
    '*  CONTROL ARRAY SUBSTITUTES                                                                       *
    '*                                                                                                  *
    '****************************************************************************************************

    '--- cmdAdd Button ---
    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAdd.Click
        ' Checks the request in stages, each guarded by IsOkay, and on success starts
        ' AddAllDevices on a delegate thread; every failing check shows one message box and stops
        ' the later checks.
        Dim IsOkay As Boolean = Nothing
        Dim Quan, NonFixedQuan As Integer
        Dim SI As SampleItem
        Dim SubnetRec As dbSubnet = Nothing
        Dim Ranges As List(Of dbIPRange) = Nothing
        Dim Enumer As IEnumerator(Of SampleItem)

        '--- Make Sure We're Not Already Adding ---
        Try
            ' The button is hidden while adding, but this guard also keeps a second batch from
            ' starting if the handler runs anyway.
            If (m_AreAdding = False) Then

                '--- Looks Okay Configuration Wise ---
                IsOkay = True
                Quan = 0
                NonFixedQuan = 0
                ' Ignored IPs from an earlier add are dropped so that the list only ever describes
                ' the batch about to run.
                If (m_IgnoredOnlyIPS Is Nothing) Then
                    m_IgnoredOnlyIPS = New List(Of String)
                Else
                    ClearIgnoredIPS()
                End If

                '--- Quantities Have Been Entered ---
                If (IsOkay) Then
                    If (m_Items Is Nothing) Then
                        IsOkay = False
                    ElseIf (m_Items.Count = 0) Then
                        IsOkay = False
                    Else

                        '--- Get Total Requested ---
                        Try
                            ' Sums the requested quantities; for example 3 of a fixed-network type
                            ' plus 2 of another type gives Quan 5 and NonFixedQuan 2.
                            Enumer = m_Items.GetEnumerator

                            '--- Run The List ---
                            Do While (Enumer.MoveNext)
                                SI = Enumer.Current
                                If (SI.Quantity > 0) Then
                                    Quan += SI.Quantity
                                    ' Only types whose network settings are not fixed need a
                                    ' subnet, so they alone count toward the subnet checks below.
                                    If (DEVINFO(SI.DevType).FixedNetwork = False) Then
                                        NonFixedQuan += SI.Quantity
                                    End If
                                End If
                            Loop
                        Finally
                            If (Enumer IsNot Nothing) Then
                                Enumer.Dispose()
                                Enumer = Nothing
                            End If
                        End Try
                    End If
                End If

                '--- Make Sure We Have Any To Add ---
                If (IsOkay) Then
                    ' Rows exist but every quantity is zero, so there is nothing to add.
                    If (Quan = 0) Then
                        IsOkay = False
                        MsgBox("Please enter quantities for any device that should be added.", _
                               vbExclamation, "Quantities Required")
                    End If
                End If

                '--- Validate Subnet ---
                If (IsOkay) Then
                    ' When every requested type has a fixed network, SubnetRec stays Nothing;
                    ' AddAllDevices then skips range enumeration and gives those devices the
                    ' address 0.0.0.0.
                    If (NonFixedQuan > 0) Then
                        If (IsOkay) Then
                            If (cboSubnet.SelectedItem Is Nothing) Then
                                IsOkay = False
                                MsgBox("A valid subnet must be selected to add devices.", _
                                       vbExclamation, "Subnet Required")
                            Else
                                ' The later edits are made on the object returned by Clone, not on
                                ' the item held by the combo, and undefined gateway or DNS
                                ' addresses become empty strings so the checks below and the
                                ' network writes treat them as absent.
                                SubnetRec = CType(cboSubnet.SelectedItem, dbSubnet).Clone
                                If (DeviceSupport.IsDefinedAddress(SubnetRec.Gateway) = False) Then
                                    SubnetRec.Gateway = String.Empty
                                End If
                                If (DeviceSupport.IsDefinedAddress(SubnetRec.DNS1) = False) Then
                                    SubnetRec.DNS1 = String.Empty
                                End If
                                If (DeviceSupport.IsDefinedAddress(SubnetRec.DNS2) = False) Then
                                    SubnetRec.DNS2 = String.Empty
                                End If
                            End If
                        End If
                        If (IsOkay) Then
                            ' The mask is checked before ComputeAddressValues because the computed
                            ' subnet values depend on it.
                            If (ValidSubnetMask(SubnetRec.NetMask) = False) Then
                                IsOkay = False
                                MsgBox("The selected subnet requires a valid mask before it can be used to add devices.", _
                                       vbExclamation, "Invalid Subnet Mask")
                            End If
                        End If
                        If (IsOkay) Then
                            ' Values are computed only when the record reports they are not
                            ' already present; a failure here stops the add.
                            If (SubnetRec.ValuesComputed = False) Then
                                If (SubnetRec.ComputeAddressValues() = False) Then
                                    IsOkay = False
                                    MsgBox("A data error occured and the settings for this subnet could not be calculated.", _
                                           vbExclamation, "Data Error")
                                End If
                            End If
                        End If

                        '--- Verify Gateway If There Is One ---
                        If (IsOkay) Then
                            ' An empty gateway is allowed, but a gateway that is given must be a
                            ' valid IP string and must lie on this subnet.
                            If (String.IsNullOrWhiteSpace(SubnetRec.Gateway) = False) Then

                                '--- Check For Error ---
                                If (ValidIPString(SubnetRec.Gateway) = False) Then
                                    IsOkay = False
                                    MsgBox("The selected subnet requires a valid gateway before it can be used to add devices.", _
                                           vbExclamation, "Invalid Gateway")

                                    '--- Make Sure Subnet Can Route To It ---
                                ElseIf (SubnetRec.AddressOnSubnet(SubnetRec.Gateway) = False) Then
                                    IsOkay = False
                                    MsgBox("The Gateway is not a valid IP Address on this subnet.", _
                                           vbExclamation, "Invalid Gateway")
                                End If
                            End If
                        End If

                        '--- Reads Must Be Good To Continue ---
                        If (IsOkay) Then
                            ' The ranges read here are attached to the subnet record, and
                            ' AddAllDevices draws every IP address from them through the range
                            ' enumeration.
                            If (dbAccess.IPRanges_GetAll(SubnetRec.SubnetID, Ranges) = False) Then
                                IsOkay = False
                                MsgBox("A data error occured and devices cannot be added at this time.", _
                                       vbExclamation, "Data Error")
                            ElseIf (Ranges.Count = 0) Then
                                IsOkay = False
                                MsgBox("IP Address ranges must be defined for this subnet.", _
                                       vbExclamation, "IP Ranges Required")
                            Else
                                SubnetRec.DefinedRanges = Ranges
                            End If
                        End If
                    End If
                End If

                '--- Do The Add If Okay ---
                If (IsOkay) Then

                    '--- Set Cursor ---
                    Me.Cursor = Cursors.WaitCursor

                    '--- Setup To Add ---
                    SetEnvironmentAddStart()

                    '--- Start The Task ---
                    Try
                        ' BeginInvoke runs AddAllDevices on a thread-pool thread, and AddComplete
                        ' is called back there when it returns. The two False values only fill the
                        ' ByRef slots; their final values come back through EndInvoke.
                        Dim AddDel As New AddAllDevicesDelegate(AddressOf AddAllDevices)
                        AddDel.BeginInvoke(SubnetRec, False, False,
                                           New AsyncCallback(AddressOf AddComplete), Nothing)

                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString)
                        ' Only reached when the task could not be started; the UI is unlocked
                        ' again through SetEnvironmentAddStop so the user can press Continue.
                        UpdateMsgText("Unable to add all requested devices or data to the system at this time.", FAIL_COLOR)
                        SetEnvironmentAddStop()
                    End Try
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            '--- Restore Cursor ---
        Finally
            ' After a successful start the wait cursor is kept; SetEnvironmentAddStop restores it
            ' when the batch ends.
            If (IsOkay = False) Then
                Me.Cursor = Cursors.Default
            End If
        End Try
    End Sub

    '--- cmdClose Button ---
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Try
            ' Closing is allowed when no add is running or the running add has finished; the
            ' Closing handler keeps the same rule for other ways of closing.
            If ((m_AreAdding = False) Or m_AddComplete) Then
                Me.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '--- cmdContinue Button ---
    Private Sub cmdContinue_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdContinue.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            ' Reduces each quantity by what was added, so pressing Add again only requests the
            ' remainder, then unlocks the form.
            ResetValuesAfterAdd()
            SetEnvironmentNormal()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '--- cmdEdit Button ---
    Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEdit.Click
        Dim NewSubnet As dbSubnet = Nothing
        Dim DB As dbSubnet
        Dim Form As frmSubnet

        '--- Get The Current Entry In The Combo Box ---
        Try
            ' Edits the selected subnet in a modal dialog; it does nothing while an add is active
            ' or when no subnet is selected.
            If ((m_AreAdding = False) AndAlso (cboSubnet.SelectedItem IsNot Nothing)) Then
                DB = CType(cboSubnet.SelectedItem, dbSubnet)

                '--- Launch The Edit Form On That Subnet ---
                Form = New frmSubnet
                Form.SubnetID = DB.SubnetID
                Form.LockActive = True
                Form.ShowDialog(Me)
                ' A non-null result means the subnet was saved, so the combo is refilled with that
                ' subnet selected and the main form is given the new record.
                NewSubnet = Form.ResultObj

                '--- Refresh The SubnetCombo ---
                If (NewSubnet IsNot Nothing) Then
                    FillSubnetBox(NewSubnet.SubnetID)
                    frmMaine.DefInstance.UpdateSubnetDesc(NewSubnet)
                End If

                '--- Refresh The Display If Needed ---
                If ((Form.AnyDeviceModified) Or (Form.IdentityChanged)) Then
                    ' The main display is refreshed only if the dialog reports device or identity
                    ' changes.
                    Call frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
                End If

                '--- Clean Up ---
                Form.Dispose()
                Form = Nothing
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '--- cmdIgnored Button ---
    Private Sub cmdIgnored_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdIgnored.Click
        Dim I As Integer
        Dim IP As String
        Dim Form As frmIPAdditional
        Dim ClearedIPS As HashSet(Of String)

        '--- Show The List To The User ---
        Try
            ' The button is only visible when the list has entries, and this handler also requires
            ' that no add is in progress.
            If ((m_AreAdding = False) AndAlso (m_IgnoredOnlyIPS IsNot Nothing)) Then
                If (m_IgnoredOnlyIPS.Count > 0) Then

                    '--- Show The Form ---
                    Form = New frmIPAdditional
                    ' The dialog gets a copy made with ToList, and only entries it reports as
                    ' cleared are removed from this form's list.
                    Form.IgnoredIPS = m_IgnoredOnlyIPS.ToList
                    Form.ShowDialog(Me)

                    '--- Make Any Requested Changes ---
                    Try
                        ClearedIPS = Form.ClearedIPS
                        If (ClearedIPS.Count > 0) Then
                            ' Walks from the end so that RemoveAt does not shift entries the loop
                            ' has not yet checked.
                            For I = (m_IgnoredOnlyIPS.Count - 1) To 0 Step -1
                                IP = m_IgnoredOnlyIPS(I)
                                If (ClearedIPS.Contains(IP)) Then
                                    m_IgnoredOnlyIPS.RemoveAt(I)
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString)
                    Finally
                        ' Runs even if the dialog returned no cleared set, so the button's
                        ' visibility always matches the list afterwards.
                        SetIgnoredButton()
                    End Try

                    '--- Clean Up ---
                    Form.Dispose()
                    Form = Nothing
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '--- cmdNew Button ---
    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNew.Click
        Dim NewSubnet As dbSubnet
        Dim Form As frmSubnet

        '--- Launch The Edit Form For A New Subnet Then Update Box ---
        Try
            If (m_AreAdding = False) Then
                Form = New frmSubnet
                ' A SubnetID of 0 opens the subnet dialog for a new record instead of an existing
                ' one.
                Form.SubnetID = 0
                Form.LockActive = True
                Form.ShowDialog(Me)
                NewSubnet = Form.ResultObj

                '--- Refresh The SubnetCombo ---
                If (NewSubnet IsNot Nothing) Then
                    FillSubnetBox(NewSubnet.SubnetID)
                    frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
                End If

                Form.Dispose()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '--- cmdStop Button ---
    Private Sub cmdStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdStop.Click
        Try
            ' The worker sees the flag before its next device and ends the batch with an error
            ' result; the button is disabled so the request is made once.
            m_StopPressed = True
            cmdStop.Enabled = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '--- dg1 DataGridView ---
    Private Sub dg1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles dg1.KeyDown
        Try
            ' Delete or Backspace on a Quantity cell writes an empty string, which QuantityStr
            ' turns into 0 and shows as blank.
            If ((m_AreAdding = False) AndAlso _
                ((e.KeyCode = Keys.Delete) Or (e.KeyCode = Keys.Back)) AndAlso _
                (dg1.CurrentCell.ColumnIndex = COL_QUAN)) Then
                dg1.CurrentCell.Value = ""
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub dgStandard_EditingControlShowing(ByVal sender As Object, _
                            ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dg1.EditingControlShowing
        Try
            ' The editing control can be reused between cells, so the handler is always removed
            ' first and added back only for the Quantity column, which never leaves it attached
            ' twice or left on other columns.
            RemoveHandler e.Control.KeyPress, AddressOf NumericCellKeyPress
            If (dg1.CurrentCell.ColumnIndex = COL_QUAN) Then
                AddHandler e.Control.KeyPress, AddressOf NumericCellKeyPress
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '--- cboView Combo Box ---
    Private Sub cboView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboView.SelectedIndexChanged
        Dim ActiveView As Integer

        '--- Get The Value ---
        Try
            ' An empty selection falls back to showing every model.
            If (cboView.SelectedItem Is Nothing) Then
                ActiveView = VIEW_ALL
            Else
                ActiveView = CType(cboView.SelectedItem, clsItemForList).ItemVal
            End If

            '--- Fill It In If Needed ---
            m_LastView = ActiveView
            ' FillDataSource rebuilds every row with Quantity 0, so changing the view discards
            ' quantities already typed in.
            Call FillDataSource(m_LastView)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '--- cboSubnet Drop Down Style Combo Box ---
    Private Sub cboSubnet_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles cboSubnet.KeyPress
        Try
            ' Blocks the keys '0' to '9' in the subnet combo; any exception also marks the key
            ' handled.
            If ((e.KeyChar >= ChrW(48)) And (e.KeyChar <= ChrW(57))) Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub
    Private Sub cboSubnet_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboSubnet.SelectedIndexChanged
        Dim TheMask As String = ""
        Dim TheGateway As String = ""

        '--- Display The Label Values ---
        Try
            ' Skipped IPs belong to the previous subnet's ranges, so they are cleared whenever the
            ' selection changes.
            Call ClearIgnoredIPS()

            '--- Get The Selected Item ---
            If (cboSubnet.SelectedItem IsNot Nothing) Then
                With CType(cboSubnet.SelectedItem, dbSubnet)
                    TheMask = .NetMask
                    ' Only a defined gateway is shown; otherwise the label shows no address.
                    If (DeviceSupport.IsDefinedAddress(.Gateway)) Then
                        TheGateway = .Gateway
                    End If
                End With
            End If

            '--- Display The Info ---
            lblMask.Text = "Mask:  " & TheMask
            lblGateway.Text = "Gateway:  " & TheGateway


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '****************************************************************************************************
    '*                                                                                                  *
    '*  PROPERTIES                                                                                      *
    '*                                                                                                  *
    '****************************************************************************************************
    Public ReadOnly Property AnyAdded As Boolean
        Get
            ' True when at least one batch ended its multi-transaction with devices written during
            ' this form's life.
            Return m_AnyAdded
        End Get
    End Property

    '****************************************************************************************************
    '*                                                                                                  *
    '*  FORM OVERRIDES                                                                                  *
    '*                                                                                                  *
    '****************************************************************************************************

    '--- Tell The GUI Scaler To Adjust The Factor ---
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            ' The base scaling is done first, then the scaler gets the new factor so
            ' SetupButtonImages can choose between the large and small images.
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()

            '--- For Troubleshooting Only ---
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '5-17-10
    '--- Initialize The Form ---
    Private Sub frmAddSampleDevices_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' The order matters: the grid columns must exist before FillViewBox sets the view,
            ' because that selection fires cboView_SelectedIndexChanged, which fills the grid.
            m_AnyAdded = False
            m_IgnoredOnlyIPS = New List(Of String)
            Icon = My.Resources.BoxGray
            Call SetupGrid()
            ' A SubnetToSelect of 0 normally selects the first subnet in the sorted list.
            Call FillSubnetBox(0)
            Call FillViewBox(m_LastView)
            Call SetEnvironmentNormal()

            '--- For Troubleshooting Only ---
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '--- Always Let Us In And Out Even In Trouble ---
    Private Sub frmAddSampleDevices_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        Try
            ' Cancels any close while a batch is running, so the worker never touches a form that
            ' has been closed.
            If ((m_AreAdding = True) And (m_AddComplete = False)) Then
                e.Cancel = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '****************************************************************************************************
    '*                                                                                                  *
    '*  PRIVATE METHODS                                                                                 *
    '*                                                                                                  *
    '****************************************************************************************************

    '4-14-10
    '--- Add The Requested Network Of Boxes As Sample Devices ---
    Private Function AddAllDevices(ByVal SubnetRec As dbSubnet, _
                                   ByRef CommitFail As Boolean, ByRef NeedMoreIP As Boolean) As Boolean
        ' Runs on the delegate thread. Inside one multi-transaction it loads the existing MACs and
        ' used IPs, then for each row with a quantity builds a box record and feature set and adds
        ' that many devices, each with a new MAC and the next free IP. It returns True only when
        ' no step failed and Stop was not pressed; CommitFail reports a failed end of the
        ' multi-transaction and NeedMoreIP reports running out of addresses.
        Dim I As Integer
        Dim J As Integer
        Dim MacTry As Integer
        Dim Max As Integer
        Dim Cnt As Integer
        Dim IPVal As UInteger
        Dim NewMac As String
        Dim SortMac As String
        Dim SortIP As String
        Dim NetMask As String
        Dim Gateway As String = Nothing
        Dim DNS1 As String = Nothing
        Dim DNS2 As String = Nothing
        Dim FilesPath As String = Nothing
        Dim Succ As String = ""
        Dim CodeLen As Integer
        Dim IDVer As Version
        Dim FeatSet As FeatureSet
        Dim FeatItem As FeatureItem
        Dim BoxRec As dbBox
        Dim TypeRec As dbDevType = Nothing
        Dim Item As SampleItem
        Dim Rand As Random
        Dim IPAddr As Net.IPAddress
        Dim LocalIP As String
        Dim Feats As List(Of dbModelFeature) = Nothing
        Dim Cond As BoxConditions
        Dim ModelFeat As dbModelFeature
        Dim ExistingMacs As HashSet(Of String) = Nothing
        Dim UsedIPS As HashSet(Of String) = Nothing
        Dim AddedMacs As HashSet(Of String) = Nothing
        Dim OnlyIPS As HashSet(Of String) = Nothing
        Dim TheTime As Date
        Dim Enumer As IEnumerator(Of SampleItem)
        Dim FeatEnum As List(Of dbModelFeature).Enumerator
        Dim TempEx As Exception
        Dim Exs As Exception

        '--- Add The Requested Devices ---
        Try
            '--- Init ---
            CommitFail = False
            NeedMoreIP = False
            Dim ErrorFound As Boolean = False
            AddedMacs = New HashSet(Of String)
            ' The local machine's own address is never handed to a sample device.
            IPAddr = clsNetInterface.GetLocalIPAddress()

            '--- Reset The Range Enumerations ---
            If (SubnetRec IsNot Nothing) Then
                ' Restarts the subnet's range enumeration so addresses are drawn from the first
                ' range; this is skipped when only fixed-network types were requested.
                SubnetRec.BeginRangeEnum()
            End If

            '--- Begin The Transaction ---
            dbAccess.Transaction_Flush()
            ' If the multi-transaction cannot begin, nothing is read or written and the function
            ' returns False without setting CommitFail.
            If (dbAccess.Transaction_MultiBegin = False) Then
                ErrorFound = True
            Else
                Try

                    '--- Get Box Condition List ---
                    Cond = New BoxConditions
                    ' Ignored boxes are included so that a new MAC can never collide with any box
                    ' already stored.
                    Cond.IncludeIgnored = True
                    If (dbAccess.Boxes_GetMacs(ExistingMacs, Cond) = False) Then
                        ErrorFound = True

                        '--- Get IP List ---
                    ElseIf (dbAccess.Devices_GetAllUsedIP(UsedIPS) = False) Then
                        ErrorFound = True
                    Else

                        '--- Get Ignored IPS ---
                        dbAccess.Devices_GetIgnoredOnlyIP(OnlyIPS)

                        '--- Get Current Time ---
                        TheTime = DateTime.Now

                        '--- Seed Random Generator And Determine Code Length ---
                        Rand = New Random(CInt(TheTime.Ticks And Integer.MaxValue))
                        ' The random generator is seeded from the clock ticks masked to a
                        ' non-negative Int32. The shared code length is forced to 3 only when no
                        ' stored box uses codes.
                        If (dbAccess.Boxes_ExistForDevCondition(DevConditionTypes.UsesCodes) = False) Then
                            CURRENT_CODE_LENGTH = 3
                        End If

                        '--- Init The Constant Box Fields ---
                        BoxRec = New dbBox
                        ' One record object is reused for every device: these fields are set once
                        ' here, the type fields once per row, and MacNum and IPAddr once per
                        ' device before each AddSingleDevice call.
                        BoxRec.ToolVersMajor = WhoAmIVers.Major
                        BoxRec.ToolVersMinor = WhoAmIVers.Minor
                        BoxRec.ScanState = 3
                        BoxRec.WasVerified = False
                        BoxRec.WasReplaced = False
                        BoxRec.WasRecovered = False
                        BoxRec.UpdateRequired = False
                        BoxRec.ResetRequired = False
                        BoxRec.FirmSuggest = False
                        BoxRec.JustScanned = False
                        BoxRec.UseDefaults = False
                        BoxRec.HasDefaultGroup = False
                        BoxRec.LastUpdateName = "local"
                        BoxRec.LastUpdateTime = ""
                        BoxRec.SecureStamp = ""
                        BoxRec.DialCodeLength = CURRENT_CODE_LENGTH
                        BoxRec.HostName = ""
                        BoxRec.DomainName = ""
                        BoxRec.PlatformRev = ""
                        BoxRec.PlatformTag = ""
                        BoxRec.FirmwareTag = ""
                        BoxRec.AskedUnsecure = False
                        BoxRec.TimeRev = ""
                        BoxRec.EncryptGroup = ""
                        BoxRec.CommState = 0

                        '--- Create The Item ---
                        Try
                            Enumer = m_Items.GetEnumerator

                            '--- Run The List ---
                            Do While (Enumer.MoveNext)
                                Item = Enumer.Current
                                ' Rows with a zero quantity are skipped without any database
                                ' reads.
                                Max = Item.Quantity

                                '--- Only If Requested ---
                                If (Max > 0) Then

                                    '--- Init ---
                                    TypeRec = Nothing
                                    FeatSet = Nothing
                                    ' Cnt holds the model ID, which is used later to look up the
                                    ' model's features, and J holds the device type that indexes
                                    ' DEVINFO.
                                    Cnt = Item.ModelID
                                    J = Item.DevType

                                    '--- Get The Type Record ---
                                    If (dbAccess.DevTypes_GetItem(J, TypeRec) = False) Then
                                        ' A missing type record marks the batch as failed but only
                                        ' skips this row; later rows are still processed.
                                        ErrorFound = True
                                    Else

                                        '--- Setup Type Item ---
                                        BoxRec.BoxName = ""
                                        BoxRec.Flashers = 0
                                        ' The software and replacement versions both start at the
                                        ' type's current version, and the type and original type
                                        ' are both J.
                                        BoxRec.UseSecure = DEVINFO(J).AlwaysSecureComm
                                        BoxRec.SoftwareMajor = TypeRec.CurrVersMajor
                                        BoxRec.SoftwareMinor = TypeRec.CurrVersMinor
                                        BoxRec.SoftwareBuild = TypeRec.CurrVersBuild
                                        BoxRec.ReplaceMajor = TypeRec.CurrVersMajor
                                        BoxRec.ReplaceMinor = TypeRec.CurrVersMinor
                                        BoxRec.ReplaceBuild = TypeRec.CurrVersBuild
                                        BoxRec.Model = Item.Model
                                        BoxRec.DevType = J
                                        BoxRec.OrigType = J
                                        If (DEVINFO(J).OneWayMode = OneWayModes.FixedOW) Then
                                            BoxRec.OneWayFlag = True
                                        Else
                                            BoxRec.OneWayFlag = False
                                        End If

                                        '--- Get The Version ---
                                        IDVer = BoxRec.GetVersion()

                                        '--- Setup Channel, I/O, Relays, AuxInputs ---
                                        If (DEVINFO(J).HasSerialProps) Then
                                            ' Types with serial properties always get at least one
                                            ' port, so a model record with 0 still yields 1; other
                                            ' types get 0.
                                            BoxRec.SerialPorts = Math.Max(Item.SerialPorts, 1)
                                        Else
                                            BoxRec.SerialPorts = 0
                                        End If
                                        ' Types that ignore property values get zero channels,
                                        ' I/O, relays and aux inputs whatever the model record
                                        ' says.
                                        If (DEVINFO(J).IgnoresPropVals) Then
                                            BoxRec.Channels = 0
                                            BoxRec.Inputs = 0
                                            BoxRec.Relays = 0
                                            BoxRec.VirtRelays = 0
                                            BoxRec.AuxInputs = 0
                                            BoxRec.InputChannels = 0
                                            BoxRec.InputConfig = 255
                                        Else
                                            BoxRec.Channels = Item.Channels
                                            BoxRec.Inputs = Item.Inputs
                                            BoxRec.Relays = Item.Relays
                                            BoxRec.VirtRelays = Item.VirtRelays
                                            BoxRec.AuxInputs = Item.AuxInputs
                                            BoxRec.InputChannels = Item.InputChannels
                                            ' The input configuration is chosen in order: input
                                            ' channels present, then support for the input
                                            ' configuration feature at this version, otherwise the
                                            ' default value.
                                            If (BoxRec.InputChannels > 0) Then
                                                BoxRec.InputConfig = 254
                                            ElseIf (DEVINFO(J).UseInputConfig.HasFeature(IDVer)) Then
                                                BoxRec.InputConfig = 0
                                            Else
                                                BoxRec.InputConfig = 255
                                            End If
                                        End If

                                        '--- Get The Type Specific Startup Rev ---
                                        If (DEVINFO(J).StartupRevType = StartupRevTypes.RevIsSoftware) Then
                                            ' The startup revision is derived from the software
                                            ' version only for types that use that revision kind;
                                            ' the replacement startup copies whichever value was
                                            ' chosen.
                                            BoxRec.StartupRev = DEVINFO.FixSoftwareRev(IDVer, "", J)
                                        Else
                                            BoxRec.StartupRev = "1.00"
                                        End If
                                        BoxRec.ReplaceStartup = BoxRec.StartupRev

                                        '--- Get The Path To Uniboot and Default Dir ---
                                        FilesPath = DataFiles.GetDefaultsDir(VoipShared.PATH_APP, CType(J, DeviceTypes))

                                        '--- Get The Feature Set ---
                                        If (dbAccess.ModelFeatures_GetAll(Cnt, Feats) = False) Then
                                            ' If the model features cannot be read, FeatSet stays
                                            ' Nothing, and the device loop below then fails on its
                                            ' first pass for this row.
                                            ErrorFound = True
                                        Else

                                            '--- Setup Basic Set From Device Type ---
                                            FeatSet = DEVINFO(J).KnownSet.Clone

                                            '--- Get The Model Specific Set ---
                                            If (Feats.Count > 0) Then
                                                ' Model features are added to a clone of the type's
                                                ' known set, unlocked for the additions and locked
                                                ' again, and only types not already in the set are
                                                ' added, with their state set on.
                                                FeatSet.Locked = False
                                                FeatEnum = Feats.GetEnumerator
                                                Do While (FeatEnum.MoveNext)
                                                    ModelFeat = FeatEnum.Current

                                                    '--- If Not In Set Then Add It ---
                                                    If (FeatSet.Contains(CType(ModelFeat.FeatType, FeatureTypes)) = False) Then
                                                        FeatItem = New FeatureItem(CType(ModelFeat.FeatType, FeatureTypes))
                                                        FeatItem.FeatState = True
                                                        FeatItem.FeatData = ModelFeat.FeatData
                                                        FeatItem.FeatString = ModelFeat.FeatString
                                                        FeatSet.Add(FeatItem)
                                                    End If
                                                Loop
                                                FeatSet.Locked = True
                                            End If
                                        End If

                                        '--- If Fixed Then Setup Network Values ---
                                        If (DEVINFO(J).FixedNetwork) Then
                                            ' Fixed-network types get a zero mask and no gateway
                                            ' or DNS; these values go to AddSingleDevice, which
                                            ' writes fixed types with empty strings.
                                            NetMask = "0.0.0.0"
                                            Gateway = String.Empty
                                            DNS1 = String.Empty
                                            DNS2 = String.Empty

                                            '--- Else Use Subnet Values ---
                                        Else
                                            ' Uses the values cleaned up in cmdAdd_Click, so
                                            ' undefined gateway or DNS entries arrive here as
                                            ' empty strings.
                                            NetMask = SubnetRec.NetMask
                                            Gateway = SubnetRec.Gateway
                                            DNS1 = SubnetRec.DNS1
                                            DNS2 = SubnetRec.DNS2
                                        End If

                                        '--- Loop For Current Type ---
                                        For I = 1 To Max

                                            '--- Reset Return Value Strings ---
                                            If ((m_StopPressed) Or (FeatSet Is Nothing)) Then
                                                ' Exit For leaves only this row's loop; the outer
                                                ' loop goes on to the next row, which then fails at
                                                ' once here too because the flag stays set.
                                                ErrorFound = True
                                                Exit For
                                            Else
                                                SortMac = String.Empty
                                                SortIP = String.Empty

                                                '--- Find a Unique MAC Address ---
                                                For MacTry = 1 To 500

                                                    '--- Get A MAC ---
                                                    NewMac = GenerateNewMac(Rand)

                                                    '--- See If This Mac Exists ---
                                                    If (ExistingMacs.Contains(NewMac) = False) Then
                                                        ' Up to 500 random MACs are tried; the first one not
                                                        ' in ExistingMacs is taken.
                                                        SortMac = NewMac
                                                        Exit For
                                                    End If
                                                Next

                                                '--- Skip If No Mac Available ---
                                                If (String.IsNullOrWhiteSpace(SortMac)) Then
                                                    ' When all 500 tries collide, this device is skipped
                                                    ' and the batch is marked failed, but the loop goes
                                                    ' on with the next device.
                                                    ErrorFound = True
                                                Else

                                                    '--- Find A Unique IP Address ---
                                                    If (DEVINFO(J).FixedNetwork) Then
                                                        SortIP = "0.0.0.0"
                                                    ElseIf (SubnetRec IsNot Nothing) Then
                                                        ' Draws addresses until a usable one is found, the
                                                        ' ranges are done, or a zero value reports that no
                                                        ' addresses are left.
                                                        Do While ((SubnetRec.DoneRangeEnum = False) And (NeedMoreIP = False) And _
                                                                  (String.IsNullOrWhiteSpace(SortIP)))

                                                            '--- Get The Next IP Address ---
                                                            IPVal = SubnetRec.GetNextRangeValue

                                                            '--- If 0 Then All IPS Used ---
                                                            If (IPVal = 0) Then
                                                                ' Setting NeedMoreIP here also ends the loop, and
                                                                ' since the flag is never cleared in this loop,
                                                                ' every later non-fixed device also gets no address.
                                                                NeedMoreIP = True
                                                            Else

                                                                '--- Get The String ---
                                                                LocalIP = Nortavio.Common.IPSupport.UInt32ToIPString(IPVal)

                                                                '--- Make Sure Not Embedded Device ---
                                                                If (LocalIP <> IPAddr.ToString) Then

                                                                    '--- Make Sure Range Is Not Already Used ---
                                                                    If (UsedIPS.Contains(LocalIP) = False) Then

                                                                        '--- Use This One ---
                                                                        SortIP = LocalIP

                                                                        '--- If Ignored Then Track It ---
                                                                    ElseIf ((OnlyIPS IsNot Nothing) AndAlso _
                                                                            (OnlyIPS.Contains(LocalIP))) Then
                                                                        ' A used address that belongs only to ignored
                                                                        ' devices is recorded so the user can review it with
                                                                        ' the Ignored button; any other used address is
                                                                        ' skipped silently.
                                                                        m_IgnoredOnlyIPS.Add(LocalIP)
                                                                    End If
                                                                End If
                                                            End If
                                                        Loop
                                                    End If

                                                    '--- Skip If No IP Available ---
                                                    If (String.IsNullOrWhiteSpace(SortIP)) Then
                                                        ' Running out of addresses ends this row's loop;
                                                        ' later non-fixed rows also fail, while
                                                        ' fixed-network rows can still be added.
                                                        ErrorFound = True
                                                        NeedMoreIP = True
                                                        Exit For
                                                    Else

                                                        '--- Assign The Values ---
                                                        BoxRec.MacNum = SortMac
                                                        BoxRec.IPAddr = SortIP
                                                        ' The MAC and IP are reserved before the write, so
                                                        ' even a failed AddSingleDevice does not have its
                                                        ' address handed to a later device in this batch.
                                                        ExistingMacs.Add(SortMac)
                                                        UsedIPS.Add(SortIP)

                                                        '--- Add This Device To The System ---
                                                        If (AddSingleDevice(BoxRec, FeatSet, NetMask, _
                                                                            Gateway, DNS1, DNS2, FilesPath) = False) Then
                                                            ErrorFound = True
                                                        Else

                                                            '--- Add Successful So Increment And Track Added ---
                                                            Me.Invoke(New MethodInvoker(Sub() Item.TotalAdded += 1))
                                                            AddedMacs.Add(SortMac)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            Loop
                        Finally
                            If (Enumer IsNot Nothing) Then
                                Enumer.Dispose()
                                Enumer = Nothing
                            End If
                        End Try

                        '--- Enforce Boxes Column Length If There Is One And Have Added Some ---
                        If (AddedMacs.Count > 0) Then
                            Try
                                ' Runs once after the loop and only if something was added,
                                ' synchronizing device data with the code length from
                                ' GetEnforceCodeLength inside its own transaction.
                                If (dbAccess.Transaction_Begin(Succ) = False) Then
                                    ErrorFound = True
                                Else
                                    CodeLen = GetEnforceCodeLength()
                                    If (dbAccess.Devices_Synchronize_Data(True, "", CodeLen) = False) Then
                                        ErrorFound = True
                                    End If
                                End If
                            Catch TempEx
                                Trace.WriteLine(TempEx.ToString)
                            Finally
                                ' The commit in Finally is attempted whether or not the
                                ' synchronize step threw, and a failed commit marks the batch as
                                ' failed.
                                If (dbAccess.Transaction_Commit(Succ) = False) Then
                                    ErrorFound = True
                                End If
                            End Try
                        End If
                    End If

                Catch Exs
                    ' Any exception inside the multi-transaction marks the batch failed; the
                    ' Finally below still ends the transaction.
                    ErrorFound = True
                    Trace.WriteLine(Exs.ToString)

                Finally
                    ' m_AnyAdded is set only when the multi-transaction ends successfully and at
                    ' least one MAC was added.
                    If (dbAccess.Transaction_MultiEnd()) Then
                        If (AddedMacs.Count > 0) Then
                            m_AnyAdded = True
                        End If
                    Else
                        ErrorFound = True
                        ' A failed end is reported as a commit failure: NeedMoreIP is cleared so
                        ' AddComplete shows the commit message and not the IP-range one.
                        CommitFail = True
                        NeedMoreIP = False
                        Try
                            Enumer = m_Items.GetEnumerator

                            '--- Run The List ---
                            Do While (Enumer.MoveNext)
                                Item = Enumer.Current
                                ' Every row's added count is reset to 0 and the ignored list is
                                ' cleared after a failed end.
                                Item.TotalAdded = 0
                            Loop
                        Finally
                            If (Enumer IsNot Nothing) Then
                                Enumer.Dispose()
                                Enumer = Nothing
                            End If
                        End Try

                        '--- Get Rid Of Confusion ---
                        Call ClearIgnoredIPS()
                    End If
                End Try
            End If


            '--- Looks Okay ---
            Return Not ErrorFound

            '--- Problem ---
        Catch ex As Exception
            ' Errors outside the inner handlers, such as no local address or a failed range reset,
            ' return False without setting CommitFail.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    '4-14-10
    '--- After Adding Has Completed ---
    Private Sub AddComplete(ByVal ar As IAsyncResult)
        ' Runs on the thread that finished the delegate, not the UI thread; the methods it calls
        ' that touch controls marshal through Invoke or BeginInvoke.
        Dim Msg As String
        Dim Result As AddAllDevicesDelegate
        Dim WasAdded As Boolean
        Dim MoreIP As Boolean
        Dim CommitFail As Boolean
        Dim ConflictFound As Boolean

        '--- Setup For MainForm Update ---
        Try
            Try
                ' EndInvoke returns the function result and writes the final ByRef values into
                ' CommitFail and MoreIP; if it throws, all three stay False and the generic
                ' failure message is shown.
                Result = CType(CType(ar, System.Runtime.Remoting.Messaging.AsyncResult).AsyncDelegate, AddAllDevicesDelegate)
                WasAdded = Result.EndInvoke(CommitFail, MoreIP, ar)
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

            '-- The Action Completed ---
            If (WasAdded) Then
                ' The ignored list is cleared after success and after a commit failure, and kept
                ' only for a failure caused by running out of IPs, where it may explain which
                ' addresses were skipped.
                Call ClearIgnoredIPS()
                Call UpdateMsgText("All requested devices have been added to the system.", GOOD_COLOR)

                '--- Was Action Aborted ---
            ElseIf (CommitFail) Then
                Call ClearIgnoredIPS()
                Call UpdateMsgText("Commit Failure : Addition of new devices could not be finalized.", FAIL_COLOR)

                '--- Error Condition ---
            Else
                Msg = "Unable to add all requested devices or data to the system."
                ' For example, asking for 10 devices when the ranges hold 8 free addresses yields
                ' this longer message, and the ignored IPs stay listed.
                If (MoreIP) Then
                    Msg &= vbCrLf & "More IP Adresss ranges are needed on this subnet."
                Else
                    Call ClearIgnoredIPS()
                End If
                Call UpdateMsgText(Msg, FAIL_COLOR)
            End If

            '--- Update Mainform ---
            Call frmMaine.DefInstance.RefreshDisplay(True, True, True, True)

            '--- If Not Showing Conflicts From Form Then Check For Them ---
            If (frmMaine.DefInstance.ShowingConflicts = False) Then
                ' Conflicts are checked here only when the main form is not already showing them.
                Call CheckForAllConflicts(Me, True, False, ConflictFound)
            End If

            '--- For Troubleshooting Only ---
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

            '--- Always Do This ---
        Finally
            ' Always runs, so Continue and Close become usable again even when the result handling
            ' throws.
            Call SetEnvironmentAddStop()
        End Try
    End Sub

    '6-8-10
    '--- Add A Single Newly Generated Device To System ---
    Private Function AddSingleDevice(ByVal BoxRec As dbBox, ByVal FeatSet As FeatureSet, ByVal NetMask As String, _
                                    ByVal Gateway As String, ByVal DNS1 As String, ByVal DNS2 As String, _
                                    ByVal FilePath As String) As Boolean
        ' Writes one device in its own transaction: the box record, then for non-show-only types
        ' the features, files from the defaults folder and network settings, then the scan state.
        ' It commits only when every step succeeded and rolls back otherwise; the commit result is
        ' the return value.
        Dim MacID As String
        Dim J As Integer
        Dim OkayStill As Boolean
        Dim Ignored As Boolean
        Dim DoDHCP As Boolean = Nothing
        Dim ErrMsg As String = ""
        Dim BadFiles As DEFAULT_ITEMS_SAVED
        Dim DefsNeedUpdate As Boolean = Nothing
        Dim NewState As Integer

        '--- Add The Single Sample Device ---
        Try

            '--- Setup ---
            OkayStill = True
            MacID = BoxRec.MacNum
            J = BoxRec.DevType
            ' Show-only types get only the box record and a scan state; the feature, file, network
            ' and defaults steps are skipped for them.
            Ignored = DEVINFO(J).ShowOnly

            '--- Begin A New Transaction ---
            If (dbAccess.Transaction_Begin(ErrMsg) = False) Then
                ' If the transaction cannot begin, nothing is written and no rollback is
                ' attempted.
                OkayStill = False
            Else

                '--- Write Basic Info To System ---
                If ((OkayStill) AndAlso (dbAccess.Boxes_Add(BoxRec) = False)) Then
                    OkayStill = False
                End If

                '--- Write In Sample Features ---
                If ((OkayStill) And (Ignored = False)) Then
                    If (dbAccess.Features_SetForDevice(FeatSet, MacID, Nothing) = False) Then
                        OkayStill = False
                    End If
                End If

                '--- Then Get The Firmware ---
                If ((OkayStill) And (Ignored = False)) Then
                    ' DefsNeedUpdate comes back ByRef from the file reader and is used after the
                    ' state is set to flag the box for an update.
                    If (New clsFileReader().ReadAllFilesIntoDB(MacID, FilePath, False, False, True, True, _
                                                               BadFiles, DefsNeedUpdate) = False) Then
                        OkayStill = False
                    End If
                End If

                '--- Then Get Network Basic Info ---
                If ((OkayStill) And (Ignored = False)) Then

                    '--- VIP-102B ---
                    If (DEVINFO(J).FixedNetwork) Then
                        ' Fixed-network types are written with DHCP on and every address string
                        ' empty.
                        If (dbAccess.Network_UpdateBasicFull(MacID, True, "", "", "", "", "") = False) Then
                            OkayStill = False
                        End If

                        '--- Other Devices ---
                    Else
                        ' DHCP is turned off for types that ignore it; for other types the current
                        ' DHCP setting stored for this MAC is used.
                        If (DEVINFO(J).IgnoresDHCP) Then
                            DoDHCP = False
                        Else
                            DoDHCP = dbAccess.Network_GetDHCP(MacID)
                        End If
                        ' DNS1 and DNS2 are ByVal, so blanking them here affects only this device
                        ' and not the values AddAllDevices passes to later devices.
                        If (DEVINFO(J).IgnoresDNS) Then
                            DNS1 = ""
                            DNS2 = ""
                        End If
                        If (dbAccess.Network_UpdateBasicFull(MacID, DoDHCP, BoxRec.IPAddr, NetMask, _
                                                             Gateway, DNS1, DNS2) = False) Then
                            OkayStill = False
                        End If
                    End If
                End If

                '--- Then Set Box State ---
                If (OkayStill) Then

                    '--- Setup Box State ---
                    If (Ignored) Then
                        ' Show-only devices get a different scan state from the others; the state
                        ' is written after all other data.
                        NewState = 12
                    Else
                        NewState = 4
                    End If

                    '--- Update Box State ---
                    If (dbAccess.Boxes_SetScanState(MacID, NewState) = False) Then
                        OkayStill = False
                    End If
                End If

                '--- Update Defaults If Needed ---
                If ((OkayStill) And (Ignored = False)) Then
                    If (DefsNeedUpdate) Then
                        ' The return value of this call is not checked, so it cannot make the
                        ' device fail.
                        dbAccess.Boxes_SetUpdateRequired(True, MacID)
                    End If
                End If

                '--- Now Commit If Okay, Rollback If Not ---
                If (OkayStill) Then
                    ' A failed commit also makes the function return False, which AddAllDevices
                    ' counts as a failed device.
                    OkayStill = dbAccess.Transaction_Commit()
                Else
                    dbAccess.Transaction_Rollback()
                End If
            End If

            Return OkayStill


            '--- Something Went Wrong ---
        Catch ex As Exception
            ' Any exception rolls back the open transaction and returns False.
            dbAccess.Transaction_Rollback(ErrMsg)
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    '--- Clear The Ignored IP String ---
    Private Sub ClearIgnoredIPS()
        ' Always ends by refreshing the Ignored button, which marshals itself, so this can be
        ' called from the worker or callback thread.
        Try
            If (m_IgnoredOnlyIPS IsNot Nothing) Then
                m_IgnoredOnlyIPS.Clear()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            SetIgnoredButton()
        End Try
    End Sub

    '4-14-10
    '--- Make Sure The Data Source Is Filled In ---
    Private Function FillDataSource(ByVal ActiveView As Integer) As Boolean
        ' Rebuilds the grid rows for a view from the cached model list, keeping only devices that
        ' are valid, visible and not hidden from samples, and, unless the view is VIEW_ALL, in the
        ' chosen category. It returns False when a read fails.
        Dim I As SampleItem
        Dim Model As String
        Dim TypeDesc As String
        Dim TypeVal As Integer
        Dim Okay As Boolean
        Dim FillNew As Boolean
        Dim MakeItem As Boolean
        Dim Info As dbModelInfo
        Dim TypeList As Dictionary(Of Integer, dbDevType) = Nothing
        Dim Enumer As List(Of dbModelInfo).Enumerator

        '--- Fill The Data Source ---
        Try

            '--- Init Control ---
            Okay = True
            FillNew = False

            '--- Make Sure List Exists ---
            If (m_Items IsNot Nothing) Then
                ' The list is cleared and reused after the first call, so the binding set up below
                ' is made only once.
                m_Items.Clear()
            Else
                ' The grid is bound through a BindingSource to the BindingList, so the change
                ' notices from SampleItem redraw their cells.
                m_Items = New BindingList(Of SampleItem)
                m_Source = New BindingSource
                m_Source.DataSource = m_Items
                dg1.DataSource = m_Source
            End If

            '--- Fill Model Info List ---
            If (Okay) Then

                '--- See If We Need To Get Data ---
                If (m_AllItems Is Nothing) Then
                    ' The model list is read only when nothing is cached, and a failed read sets
                    ' the cache back to Nothing so the next call retries.
                    FillNew = True
                ElseIf (m_AllItems.Count = 0) Then
                    FillNew = True
                End If

                '--- If Needed Then Fill In Data ---
                If ((FillNew) AndAlso (dbAccess.ModelInfo_GetAll(m_AllItems) = False)) Then
                    Okay = False
                    m_AllItems = Nothing
                End If
            End If

            '--- Fill Display List ---
            If ((Okay) AndAlso (m_AllItems.Count > 0)) Then

                '--- Get The Dev Type List ---
                If (dbAccess.DevTypes_GetAll(TypeList) = False) Then
                    Okay = False
                Else
                    Enumer = m_AllItems.GetEnumerator
                    Do While (Enumer.MoveNext)

                        '--- Check If Visible To Be Added ---
                        Info = Enumer.Current
                        MakeItem = False
                        TypeDesc = ""
                        Model = ""
                        TypeVal = Info.DevType
                        ' A device is listed only if its type is valid, visible and not hidden
                        ' from samples, and, unless the view is VIEW_ALL, its category matches the
                        ' view.
                        If ((DEVINFO.IsValidDevice(TypeVal)) AndAlso (DEVINFO(TypeVal).DeviceVisible) AndAlso _
                            (DEVINFO(TypeVal).HideSample = False)) Then

                            '--- Check Against Active View ---
                            If (ActiveView = VIEW_ALL) Then
                                MakeItem = True
                            ElseIf (Info.CategoryID = ActiveView) Then
                                MakeItem = True
                            End If
                        End If

                        '--- If Visible Then Show It ---
                        If (MakeItem) Then

                            '--- Get The Model Info ---
                            Model = Info.ModelDesc

                            '--- See If TypeDesc Available ---
                            If (TypeList.ContainsKey(TypeVal)) Then
                                ' Models whose type has no description in the type list are left
                                ' out of the grid.
                                TypeDesc = TypeList(TypeVal).Description
                            End If

                            '--- If Type Description Available, Create The Item ---
                            If (TypeDesc.Length > 0) Then

                                '--- Only Add Model Name If Present And Not Same As TypeDesc ---
                                If ((Model.Length > 0) AndAlso (StrComp(TypeDesc, Model, CompareMethod.Text) <> 0)) Then
                                    ' The model text is appended only if present and different
                                    ' ignoring case; for example type "Intercom" with model
                                    ' "Outdoor" gives "Intercom : Outdoor", while model "intercom"
                                    ' leaves "Intercom".
                                    TypeDesc &= " : " & Model
                                End If

                                '--- Add The New Device Type To The List ---
                                I = New SampleItem
                                I.Quantity = 0
                                I.TotalAdded = 0
                                I.ModelID = Info.ModelID
                                I.Description = TypeDesc
                                I.Model = Info.Model
                                I.DevType = TypeVal
                                I.Channels = Info.Channels
                                I.InputChannels = Info.InputChannels
                                I.Inputs = Info.Inputs
                                I.Relays = Info.Relays
                                I.VirtRelays = Info.VirtRelays
                                I.AuxInputs = Info.AuxInputs
                                I.SerialPorts = Info.SerialPorts
                                ' Each new row starts with no quantity and no added count.
                                m_Items.Add(I)
                            End If
                        End If
                    Loop
                End If
            End If

            '--- Return Status ---
            Return Okay

            '--- Problem ---
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            ' The Add button is enabled only when rows exist, and this runs on every path,
            ' including failures.
            SetAddAllowed()
        End Try
    End Function

    '5-14-09
    '--- Subnet Combo Box Filling ---
    Private Function FillSubnetBox(ByVal SubnetToSelect As Integer) As Boolean
        ' Fills the subnet combo in the sort order stored in the registry, selects the subnet with
        ' the given ID, or the first one when none matches, and returns False if the read failed.
        Dim J As Integer
        Dim Okay As Boolean
        Dim SortType As SubnetSortTypes
        Dim NextSubnet As dbSubnet
        Dim Subnets As List(Of dbSubnet) = Nothing
        Dim Enumer As List(Of dbSubnet).Enumerator

        '--- Fill In List ---
        Try
            Okay = True
            cboSubnet.Items.Clear()

            '--- Get The Box List ---
            SortType = CType(Val(GetStringFromReg(REG_KEY_SUBNET_SORT, CStr(REG_DEF_SUBNET_SORT))), _
                             SubnetSortTypes)
            ' The sort order is read from the registry with a default value, converted with Val
            ' and cast to the sort enum.
            If (dbAccess.Subnets_GetAll(Subnets, True, SortType) = False) Then
                Okay = False

                '--- Fill Selected Item ---
            ElseIf (Subnets.Count > 0) Then
                Enumer = Subnets.GetEnumerator
                Do While (Enumer.MoveNext)
                    NextSubnet = Enumer.Current
                    J = cboSubnet.Items.Add(NextSubnet)
                    ' Setting SelectedIndex fires cboSubnet_SelectedIndexChanged, which clears the
                    ' ignored list and updates the mask and gateway labels.
                    If (NextSubnet.SubnetID = SubnetToSelect) Then
                        cboSubnet.SelectedIndex = J
                    End If
                Loop
            End If

            '--- Make Sure A Selection Is Made ---
            If ((cboSubnet.Items.Count > 0) AndAlso (cboSubnet.SelectedIndex < 0)) Then
                ' Guarantees a selection whenever any subnet exists, so the Add checks have a
                ' subnet to use.
                cboSubnet.SelectedIndex = 0
            End If

            '--- Return The Status ---
            Return Okay

            '--- Problem Filling Combo Box ---
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    '4-16-10
    '--- Fill The View List ---
    Private Function FillViewBox(ByVal SelectID As Integer) As Boolean
        ' Builds the view list with "All Devices" first, followed by each category with a positive
        ' ID and a description, then selects the category matching SelectID, or "All Devices" when
        ' none matches.
        Dim Index As Integer
        Dim ID As Integer
        Dim Desc As String
        Dim Okay As Boolean
        Dim Cats As List(Of dbModelCategory) = Nothing
        Dim Enumer As List(Of dbModelCategory).Enumerator

        '--- Fill In List ---
        Try
            Okay = True
            Index = 0
            cboView.Items.Clear()
            ' This entry is added before the read, so the combo has at least one item even if the
            ' category read fails.
            cboView.Items.Add(New clsItemForList(VIEW_ALL, "All Devices"))
            If (dbAccess.ModelCategories_GetAll(Cats) = False) Then
                Okay = False
            Else

                '--- Now Add The Rest ---
                Enumer = Cats.GetEnumerator
                Do While (Enumer.MoveNext)
                    Dim Cat As dbModelCategory
                    Cat = Enumer.Current
                    ID = Cat.CategoryID
                    Desc = Cat.Description
                    ' Categories with an ID at or below VIEW_ALL or with an empty description are
                    ' skipped.
                    If ((ID > VIEW_ALL) And (Desc.Length > 0)) Then
                        cboView.Items.Add(New clsItemForList(ID, Desc))
                        If (ID = SelectID) Then
                            Index = cboView.Items.Count - 1
                        End If
                    End If
                Loop
            End If

            '--- Return The Status ---
            Return Okay

            '--- Problem Filling Combo Box ---
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            If (cboView.Items.Count > 0) Then
                ' The list was just cleared, so setting the index here always fires
                ' cboView_SelectedIndexChanged, which stores the view and fills the grid.
                cboView.SelectedIndex = Index
            End If
        End Try
    End Function

    '4-14-10
    '--- Generate A New Mac ---
    Private Function GenerateNewMac(ByRef rng As Random) As String
        ' Builds a MAC as the fixed prefix "FF-FF-FF" followed by three random bytes as two-digit
        ' hex, and returns an empty string when the result is not 17 characters or generation
        ' fails.
        Dim Temp As String = "FF-FF-FF"
        Dim I As Integer
        Dim Cnt As Integer

        '--- Standard Mac Base 'FF-FF-FF' ---
        Try
            '--- Generate Random Part Of Mac ---
            Cnt = rng.Next(0, 16777215)

            '--- Create The Segments ---
            I = CInt((Cnt And &HFF0000) \ 65536)
            If (I <= 255) Then
                Temp &= "-" & LeadingZeros(Hex(I), 2)
            End If
            I = CInt((Cnt And &HFF00) \ 256)
            If (I <= 255) Then
                Temp &= "-" & LeadingZeros(Hex(I), 2)
            End If
            I = CInt(Cnt And &HFF)
            If (I <= 255) Then
                Temp &= "-" & LeadingZeros(Hex(I), 2)
            End If

            '--- Verify The Value ---
            If (Temp.Length <> 17) Then
                ' An empty result makes the caller try again, up to its limit of 500 attempts.
                Temp = ""
            End If

            '--- Report Value ---
            Return Temp

            '--- Problem Generating A Mac ---
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Attached only to the Quantity cell's editor: while adding every key is blocked, otherwise
    ''' only digits and control keys such as Backspace get through.
    ''' </summary>
    Private Sub NumericCellKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Try
            If (m_AreAdding) Then
                e.Handled = True
            ElseIf ((Char.IsDigit(e.KeyChar) = False) AndAlso (Char.IsControl(e.KeyChar) = False)) Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '--- Update Quantities Based On Items Successfully Added ---
    Private Sub ResetValuesAfterAdd()
        ' Used by Continue: each row keeps only what is still missing and its added count goes
        ' back to 0.
        Dim SITEM As SampleItem
        Dim Quan As Int32
        Dim Added As Int32
        Dim J As IEnumerator(Of SampleItem)

        '--- Set All Item Quantities To 0 ---
        Try
            If (m_Items IsNot Nothing) Then
                Try
                    J = m_Items.GetEnumerator

                    '--- Run The List ---
                    Do While (J.MoveNext)
                        SITEM = J.Current
                        Try
                            Quan = SITEM.Quantity
                            Added = SITEM.TotalAdded
                            SITEM.TotalAdded = 0
                            If (Quan > 0) Then
                                ' For example Quantity 10 with 7 added becomes 3, and 10 added out
                                ' of 10 becomes 0.
                                If (Quan > Added) Then
                                    SITEM.Quantity = Quan - Added
                                Else
                                    SITEM.Quantity = 0
                                End If
                            Else
                                SITEM.Quantity = 0
                            End If
                        Catch ex As Exception
                            Trace.WriteLine(ex.ToString)
                        End Try
                    Loop
                Finally
                    If (J IsNot Nothing) Then
                        J.Dispose()
                        J = Nothing
                    End If
                End Try
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '--- Enable/Disable Add Button ---
    Private Sub SetAddAllowed()
        ' Checks only that rows exist; the quantities are checked when Add is pressed.
        Try
            If (m_Items Is Nothing) Then
                cmdAdd.Enabled = False
            Else
                cmdAdd.Enabled = (m_Items.Count > 0)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Called on the UI thread before the worker starts: it resets the flags and locks the view,
    ''' the quantities and the subnet group, and shows Stop in place of Add.
    ''' </summary>
    Private Sub SetEnvironmentAddStart()
        Try
            m_AreAdding = True
            m_AddComplete = False
            m_StopPressed = False
            cmdClose.Enabled = False
            cboView.Enabled = False
            ' The quantity column is made read-only because the worker walks m_Items while the
            ' batch runs.
            dg1.Columns(COL_QUAN).ReadOnly = True
            cmdAdd.Visible = False
            cmdAdd.Enabled = False
            cmdStop.Visible = True
            cmdStop.Enabled = True
            cmdContinue.Visible = False
            cmdContinue.Enabled = False
            Call UpdateMsgText("Please wait while devices are added to the system...", WORK_COLOR)
            gbSubnet.Visible = False
            lblMsg.Visible = True
            Cursor = Cursors.WaitCursor
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' May be called from the callback thread, so it re-invokes itself on the UI thread; it leaves
    ''' m_AreAdding set, so only Continue or Close can be used next.
    ''' </summary>
    Private Sub SetEnvironmentAddStop()
        Try
            If (Me.InvokeRequired) Then
                Me.Invoke(New SetEnvAddStopDelegate(AddressOf SetEnvironmentAddStop))
            Else
                Cursor = Cursors.Default
                lblMsg.Visible = True
                cmdAdd.Visible = False
                cmdAdd.Enabled = False
                cmdStop.Visible = False
                cmdStop.Enabled = False
                cmdContinue.Visible = True
                cmdContinue.Enabled = True
                cmdClose.Enabled = True
                ' Setting this is what lets Close and the Closing handler allow the form to close
                ' while m_AreAdding is still True.
                m_AddComplete = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the form to its editing state: it clears all three flags, shows Add and the subnet
    ''' group, and hides Stop, Continue and the message.
    ''' </summary>
    Private Sub SetEnvironmentNormal()
        Try
            m_AreAdding = False
            m_AddComplete = False
            m_StopPressed = False
            cmdClose.Enabled = True
            cboView.Enabled = True
            cmdAdd.Visible = True
            Call SetAddAllowed()
            Call SetIgnoredButton()
            cmdStop.Visible = False
            cmdStop.Enabled = False
            cmdContinue.Visible = False
            cmdContinue.Enabled = False
            dg1.Columns(COL_QUAN).ReadOnly = False
            Call UpdateMsgText("", WORK_COLOR)
            lblMsg.Visible = False
            gbSubnet.Visible = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '--- Set Ignored IPS Visibility ---
    Private Sub SetIgnoredButton()
        ' Re-invokes itself on the UI thread when needed; the button is visible only while at
        ' least one ignored IP is listed.
        Try
            If Me.InvokeRequired Then
                Me.Invoke(New SetIgnoredButtonDelegate(AddressOf SetIgnoredButton))
            Else
                Dim TurnItOn As Boolean = False
                If (m_IgnoredOnlyIPS IsNot Nothing) Then
                    If (m_IgnoredOnlyIPS.Count > 0) Then
                        TurnItOn = True
                    End If
                End If
                cmdIgnored.Visible = TurnItOn
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '--- Setup The Button Images ---
    Private Sub SetupButtonImages()
        ' The image size follows the scaler, which ScaleControl updates before calling this.
        Try
            If (m_Scaler.UseLargeImages) Then
                cmdIgnored.Image = My.Resources.WarningLarge
            Else
                cmdIgnored.Image = My.Resources.WarningSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '5-14-09
    '--- Setup The Grid ---
    Private Function SetupGrid() As Boolean
        ' Defines three columns bound by property name, with AutoGenerateColumns off, so the other
        ' SampleItem properties never appear in the grid.
        Try
            '--- Init Grid ---
            dg1.Rows.Clear()
            dg1.Columns.Clear()
            dg1.AutoGenerateColumns = False
            dg1.AllowUserToResizeRows = False
            dg1.AllowUserToAddRows = False
            dg1.AllowUserToDeleteRows = False
            dg1.MultiSelect = False
            dg1.ShowCellToolTips = False
            dg1.RowHeadersVisible = False
            dg1.ScrollBars = ScrollBars.Both
            dg1.GridColor = Color.LightGray
            dg1.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
            dg1.SelectionMode = DataGridViewSelectionMode.CellSelect
            dg1.DefaultCellStyle.ForeColor = SystemColors.ControlText
            dg1.DefaultCellStyle.SelectionForeColor = SystemColors.ControlText
            dg1.DefaultCellStyle.BackColor = SystemColors.Window
            dg1.DefaultCellStyle.SelectionBackColor = SystemColors.Window
            dg1.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize

            '--- Add Columns ---
            Dim Col As DataGridViewTextBoxColumn

            '--- 1 Quantity ---
            Col = New DataGridViewTextBoxColumn
            ' Bound to the text form of the quantity so that zero shows as blank and typed text
            ' goes through the QuantityStr setter.
            Col.DataPropertyName = "QuantityStr"
            Col.HeaderText = "Quantity"
            Col.FillWeight = 100
            Col.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Col.SortMode = DataGridViewColumnSortMode.NotSortable
            ' The input length is the digit count of MAX_QUANTITY, so at most three digits can be
            ' typed and CInt can never overflow from this column.
            Col.MaxInputLength = CStr(SampleItem.MAX_QUANTITY).Length
            Col.ReadOnly = False
            Col.ValueType = GetType(String)
            Col.DefaultCellStyle.SelectionBackColor = SystemColors.Highlight
            Col.DefaultCellStyle.SelectionForeColor = SystemColors.HighlightText
            dg1.Columns.Add(Col)

            '--- 2 TotalAdded ---
            Col = New DataGridViewTextBoxColumn
            ' Shows the worker's running count for each row; it is read-only and updates through
            ' the TotalAdded change notice.
            Col.DataPropertyName = "TotalAdded"
            Col.HeaderText = "Total Added"
            Col.FillWeight = 100
            Col.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Col.SortMode = DataGridViewColumnSortMode.NotSortable
            Col.ReadOnly = True
            Col.ValueType = GetType(Integer)
            dg1.Columns.Add(Col)

            '--- 3 Description ---
            Col = New DataGridViewTextBoxColumn
            Col.DataPropertyName = "Description"
            Col.HeaderText = "Device"
            Col.FillWeight = 400
            Col.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Col.SortMode = DataGridViewColumnSortMode.NotSortable
            Col.ReadOnly = True
            Col.ValueType = GetType(String)
            dg1.Columns.Add(Col)

            '--- Return ---
            Return True

            '--- Error ---
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses BeginInvoke when called off the UI thread, so the caller does not wait for the label to
    ''' update.
    ''' </summary>
    Private Sub UpdateMsgText(ByVal MsgText As String, ByVal MsgColor As Color)
        Try
            If (Me.lblMsg.InvokeRequired) Then
                Me.lblMsg.BeginInvoke(New UpdateMsgTextDelegate(AddressOf UpdateMsgText), _
                                      New Object() {MsgText, MsgColor})
            Else
                Me.lblMsg.ForeColor = MsgColor
                Me.lblMsg.Text = MsgText
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
