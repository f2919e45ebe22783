' Edits the serial-port settings of one device, identified by MacNum, with one tab per serial
' port. On load the form builds its choice lists and reads the device record to size the tabs. It
' then loads the selected port's stored values into the fields. Leaving a tab saves its edits and
' selecting a tab loads the new port, so at most one port's edits are pending at a time. Saving
' validates the fields, then writes the port record, the device-wide control port and an update
' flag in one transaction. m_IgnoreClicks keeps programmatic field changes from counting as edits.
' The shared last-device and last-port values let a reopened form return to the same tab.
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Friend Class frmSerialProps
    ''' <summary>
    ''' Sentinel for m_PortNum when no tab is selected; real ports are zero-based tab indexes, so
    ''' any value above it counts as a valid port.
    ''' </summary>
    Private Const NO_PORT As Integer = -1
    Private m_MacNum As String
    Private m_PortNum As Integer
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' While True, the change and tab handlers do nothing, so filling fields from code does not
    ''' mark the form changed or trigger saves and loads.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    ''' <summary>
    ''' Shared by every instance of the form, so the selected tab survives closing the form; it is
    ''' reused only when the same MacNum is opened again.
    ''' </summary>
    Private Shared m_LastMacNum As String = ""
    Private Shared m_LastPort As Integer = 0
    ''' <summary>
    ''' True when the device's serial ports hold more than one control port value; the combo is then
    ''' shown instead of the text box, and saving reads the combo.
    ''' </summary>
    Private m_HasPortConflict As Boolean
    ''' <summary>
    ''' Index of a baud rate appended to cboBaudRate because a stored value was not among the
    ''' standard rates; -1 when no such entry exists.
    ''' </summary>
    Private m_MissingBaudIndex As Integer
    Private m_Scaler As GuiScaler
    Public Sub New()
        MyBase.New()
        m_MacNum = ""
        m_PortNum = NO_PORT
        m_MissingBaudIndex = -1
        m_Scaler = New GuiScaler()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' After the base class scales the controls, the scaler records the factor so later tab sizing
    ''' and the large/small image choice follow the current scaling.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Both panels stay hidden until LoadData finds ports, and clicks are ignored while the lists
    ''' are filled and the first port is loaded. The Finally re-enables the handlers even if loading
    ''' fails.
    ''' </summary>
    Private Sub frmSerialProps_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            m_IgnoreClicks = True
            m_HasPortConflict = False
            m_MissingBaudIndex = -1
            SetChangedState(False)
            HideAllControls()
            SetupControls()
            LoadData(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' Must be set before the form loads, because Load reads the device and its ports by this
    ''' value.
    ''' </summary>
    Public Property MacNum() As String
        Get
            MacNum = m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            ApplyChanges()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Discards pending edits by reloading the current port from the data store; the tabs are not
    ''' rebuilt.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            LoadData(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Pending edits are saved first so the copy dialog works from stored values. When the save
    ''' fails, ApplyChanges or VerifyData has already shown a message, so nothing more is reported
    ''' here.
    ''' </summary>
    Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
        Dim NewCopyForm As frmCopySettings
        Try
            If ApplyChanges() Then
                If HaveValidPort() = False Then
                    MsgBox("Settings cannot be copied from the port at this time.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Data Error")
                Else
                    Me.Cursor = Cursors.WaitCursor
                    NewCopyForm = New frmCopySettings
                    With NewCopyForm
                        .CopyType = frmCopySettings.CopyTypes.CopySerial
                        .MacNum = m_MacNum
                        .ItemNum = m_PortNum
                        .ShowDialog()
                        ' The modal dialog is disposed as soon as it closes; the cursor is reset
                        ' in Finally.
                        .Dispose()
                    End With
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Because clicks are not ignored here, these assignments raise FieldChanged, so the defaults
    ''' become unsaved edits that Apply or Cancel then acts on. Parity and flow control hold
    ''' clsItemForList entries and are matched by item value; the other lists hold plain numbers.
    ''' </summary>
    Private Sub cmdDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Try
            SelectComboValue(cboBaudRate, 9600)
            SelectComboValue(cboStopBits, 1)
            SelectComboValue(cboDataBits, 8)
            SelectComboValue(cboMaxConnections, 4)
            SelectComboByValue(cboParity, 0)
            SelectComboByValue(cboFlowControl, 0)
            cboConnectionTimeout.Text = 0
            txtTcpCtrlPort.Text = 4001
            cboTcpCtrlPort.Text = 4001
            ' The data port is offset by the zero-based tab index, so the third tab (index 2) gets
            ' 4002 + 2 = 4004.
            If HaveValidPort() Then
                txtTcpDataPort.Text = 4002 + m_PortNum
            Else
                txtTcpDataPort.Text = 4002
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Saves the port being left. If validation already showed a message, the tab change is
    ''' cancelled so the user can correct the field. Any other failure asks the user, with No as the
    ''' default button, which keeps the current tab.
    ''' </summary>
    Private Sub TabControl1_Deselecting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TabControl1.Deselecting
        Dim MsgShown As Boolean
        Try
            If m_IgnoreClicks = False Then
                If SaveData(MsgShown) = False Then
                    If MsgShown = True Then
                        e.Cancel = True
                    Else
                        If MsgBox("The data for the current port could not be saved.  Do you want to continue?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Data Error") = MsgBoxResult.No Then e.Cancel = True
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Runs after Deselecting allowed the change; it loads the newly selected port without
    ''' re-reading the device.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Try
            If m_IgnoreClicks = False Then LoadData(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Any user edit enables Apply and Cancel and sets m_InfoChanged, which SaveData checks before
    ''' writing.
    ''' </summary>
    Private Sub FieldChanged(ByVal eventSender As System.Object, ByVal e As System.EventArgs) Handles cboParity.SelectedIndexChanged, cboDataBits.SelectedIndexChanged, cboFlowControl.SelectedIndexChanged, cboMaxConnections.SelectedIndexChanged, txtTcpCtrlPort.TextChanged, txtTcpDataPort.TextChanged, cboConnectionTimeout.TextChanged, cboTcpCtrlPort.TextChanged, cboTcpCtrlPort.SelectedIndexChanged, cboBaudRate.SelectedIndexChanged, cboStopBits.SelectedIndexChanged

        Try
            If m_IgnoreClicks = False Then SetChangedState(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The key code goes to the helper by reference; a zero result marks the key handled, which
    ''' drops it. If an error occurs, the key is also dropped.
    ''' </summary>
    Private Sub NumBoxKeyPress(ByVal eventSender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtTcpDataPort.KeyPress, txtTcpCtrlPort.KeyPress, cboConnectionTimeout.KeyPress, cboTcpCtrlPort.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' Clamps to the 0 to 300 range that SetupControls offers in the timeout list; for example 450
    ''' becomes 300 and -5 becomes 0.
    ''' </summary>
    Private Function AdjustConnectionTimeout(ByVal Timeout As Integer) As Integer

        If Timeout < 0 Then
            Timeout = 0
        ElseIf Timeout > 300 Then
            Timeout = 300
        End If
        AdjustConnectionTimeout = Timeout
    End Function

    ''' <summary>
    ''' Returns whether the current port is saved, which includes the case of nothing having
    ''' changed. A generic message is shown only when VerifyData has not already reported a specific
    ''' problem.
    ''' </summary>
    Private Function ApplyChanges() As Boolean
        Dim DataSaved As Boolean
        Dim MsgShown As Boolean

        Try
            DataSaved = SaveData(MsgShown)
            If DataSaved = False And MsgShown = False Then MsgBox("The data for the current port could not be saved.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Data Error")
            ApplyChanges = DataSaved
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ApplyChanges = DataSaved
        End Try
    End Function

    Private Function HaveValidPort() As Boolean
        Dim Valid As Boolean
        Try
            Valid = False
            If m_PortNum > NO_PORT Then Valid = True
            HaveValidPort = Valid
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            HaveValidPort = Valid
        End Try
    End Function

    Private Function HideAllControls() As Boolean
        Try
            PanelCtrls.Visible = False
            PanelButtons.Visible = False
            HideAllControls = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            HideAllControls = False
        End Try
    End Function

    ''' <summary>
    ''' Returns to the remembered tab only when the same device is reopened and that index still
    ''' exists. Otherwise the first tab is used: a remembered port 3 on a device now reporting 2
    ''' ports selects tab 0. The selection is still applied when the tab count could not be matched,
    ''' but the result is then False.
    ''' </summary>
    Private Function InitializeTabs(ByVal NumPorts As Integer) As Boolean
        Dim StartFirst As Boolean = True
        Dim PortIdx As Integer

        Try
            StartFirst = True
            PortIdx = 0

            If SetNumTabs(NumPorts) = False Then
                StartFirst = False
            Else
                If ((TabControl1.TabCount > 0) AndAlso (m_MacNum = m_LastMacNum) AndAlso (m_LastPort >= 0% And m_LastPort < TabControl1.TabCount)) Then PortIdx = m_LastPort
            End If
            If ((TabControl1.TabCount > 0) AndAlso (PortIdx >= 0% And PortIdx < TabControl1.TabCount)) Then TabControl1.SelectedIndex = PortIdx
            InitializeTabs = StartFirst
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            InitializeTabs = False
        End Try
    End Function

    ''' <summary>
    ''' With InitDevice True the device record is read and the tabs and panels are rebuilt. Both
    ''' paths then take the port from the selected tab and fill the fields. In the Finally,
    ''' m_IgnoreClicks is restored to its earlier value rather than cleared, so a call made during
    ''' Load keeps clicks suppressed.
    ''' </summary>
    Public Function LoadData(ByVal InitDevice As Boolean) As Boolean
        Dim NewRes As Boolean
        Dim PrevIgnore As Boolean
        Dim NewBox As dbBox = Nothing

        Try
            NewRes = True
            PrevIgnore = m_IgnoreClicks
            m_IgnoreClicks = True
            Me.Cursor = Cursors.WaitCursor

            If InitDevice = True Then
                ' When the device record cannot be read, the panels stay hidden, but the port is
                ' still recomputed and loading continues with defaults.
                If dbAccess.Boxes_GetItem(NewBox, m_MacNum) = False Then
                    NewRes = False
                    HideAllControls()
                Else
                    If InitializeTabs(NewBox.SerialPorts) = False Then NewRes = False
                    If SetMainControlStates() = False Then NewRes = False
                End If
            End If
            ' SetCurrentPort must run before LoadPortData, since LoadPortData reads by m_PortNum.
            If SetCurrentPort() = False Then NewRes = False
            If LoadPortData() = False Then NewRes = False
            LoadData = NewRes
            Exit Function
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            LoadData = False
            Exit Function
        Finally
            m_LastMacNum = m_MacNum
            SetChangedState(False)
            Me.Cursor = Cursors.Default
            m_IgnoreClicks = PrevIgnore
        End Try
    End Function

    ''' <summary>
    ''' Fills the fields from the stored record, or from InitDefaults values when there is no valid
    ''' port or no record. The result is False when the read fails or any list cannot show the
    ''' stored value; such a list is left with no selection, which VerifyData later rejects.
    ''' </summary>
    Private Function LoadPortData() As Boolean
        Dim NewRes As Boolean
        Dim BaudIndex As Integer
        Dim PortProps As dbSerialProps = Nothing
        Dim TcpCtrlPorts As List(Of Integer) = Nothing
        Dim CtrlPort As Integer
        Dim UsePortVals As Boolean
        Dim DoUnique As Boolean
        Dim NewValid As Boolean
        Try
            NewRes = True
            UsePortVals = False
            DoUnique = False
            If HaveValidPort() = False Then
                NewRes = False
            ElseIf dbAccess.SerialProps_GetItem(m_MacNum, m_PortNum, PortProps) = False Then
                NewRes = False
            End If

            ' UsePortVals records whether the text box values came from storage; it decides below
            ' whether a single shared control port may overwrite the text box.
            If NewRes = True And Not PortProps Is Nothing Then
                UsePortVals = True
            Else
                PortProps = New dbSerialProps
                InitDefaults(PortProps, m_PortNum)
                PortProps.MacNum = m_MacNum
            End If

            txtTcpCtrlPort.Text = PortProps.TcpCtrlPort
            txtTcpDataPort.Text = PortProps.TcpDataPort
            cboConnectionTimeout.Text = PortProps.ConnectionTimeout

            ' A stored rate outside the standard list is appended and selected. For example 57600
            ' becomes index 6 after the six standard rates. When the next port uses 9600 (index
            ' 3), that extra entry is removed. It is kept when the next port uses the same unusual
            ' rate at the same index.
            NewValid = SelectComboValue(cboBaudRate, PortProps.BaudRate, BaudIndex)
            If NewValid = True Then
                If BaudIndex >= 0 AndAlso BaudIndex <> m_MissingBaudIndex Then RemoveMissingBaud()

            Else
                ' The previous extra rate is removed before the new one is added, so at most one
                ' extra entry exists and it is always last. Removing it therefore never shifts a
                ' lower selected index.
                RemoveMissingBaud()
                m_MissingBaudIndex = cboBaudRate.Items.Add(PortProps.BaudRate)
                cboBaudRate.SelectedIndex = m_MissingBaudIndex
            End If
            NewValid = SelectComboValue(cboStopBits, PortProps.StopBits)
            If NewValid = False Then
                NewRes = False
                cboStopBits.SelectedIndex = -1
            End If
            NewValid = SelectComboValue(cboDataBits, PortProps.DataBits)
            If NewValid = False Then
                NewRes = False
                cboDataBits.SelectedIndex = -1
            End If
            NewValid = SelectComboByValue(cboParity, PortProps.Parity)
            If NewValid = False Then
                NewRes = False
                cboParity.SelectedIndex = -1
            End If
            NewValid = SelectComboByValue(cboFlowControl, PortProps.FlowControl)
            If NewValid = False Then
                NewRes = False
                cboFlowControl.SelectedIndex = -1
            End If
            NewValid = SelectComboValue(cboMaxConnections, PortProps.MaxConnections)
            If NewValid = False Then
                NewRes = False
                cboMaxConnections.SelectedIndex = -1
            End If
            ' The list is rebuilt for each port from the control port values the data layer
            ' reports for this device.
            cboTcpCtrlPort.Text = ""
            cboTcpCtrlPort.Items.Clear()
            If dbAccess.SerialProps_GetTcpCtrlPorts(m_MacNum, TcpCtrlPorts) = False Then
                NewRes = False
            Else
                For Each CtrlPort In TcpCtrlPorts
                    cboTcpCtrlPort.Items.Add(CtrlPort)
                    ' With exactly one value, the combo shows it, and the text box takes it too
                    ' when the fields came from defaults. With more than one value, a conflict is
                    ' flagged and the combo preselects this port's own value.
                    If TcpCtrlPorts.Count = 1 Then
                        cboTcpCtrlPort.Text = CtrlPort
                        If UsePortVals = False Then txtTcpCtrlPort.Text = CtrlPort
                    Else
                        DoUnique = True
                        If CtrlPort = PortProps.TcpCtrlPort Then cboTcpCtrlPort.Text = CtrlPort
                    End If
                Next
            End If
            LoadPortData = NewRes
            Exit Function
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            LoadPortData = False
            Exit Function
        Finally
            ' Always applied, even after an error, so the conflict display of the previously shown
            ' port does not carry over. An empty or failed list leaves DoUnique False and shows
            ' the text box.
            SetCtrlPortConflict(DoUnique)
        End Try
    End Function

    ''' <summary>
    ''' Does nothing when no extra rate is recorded or its index is out of range; the index is reset
    ''' only after a removal.
    ''' </summary>
    Private Function RemoveMissingBaud() As Boolean
        Try
            RemoveMissingBaud = True
            If m_MissingBaudIndex >= 0 AndAlso m_MissingBaudIndex < cboBaudRate.Items.Count Then
                cboBaudRate.Items.RemoveAt(m_MissingBaudIndex)
                m_MissingBaudIndex = -1
            End If
        Catch ex As Exception
            RemoveMissingBaud = False
            Trace.WriteLine(ex.ToString())
        End Try
    End Function

    ''' <summary>
    ''' Returns True without touching the data store when nothing changed. It returns False when
    ''' there is no valid port or validation fails, and then MsgShown tells callers whether the user
    ''' already saw why.
    ''' </summary>
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim DevItem As dbSerialProps = Nothing
        Dim NewRes As Boolean
        Dim Saved As Boolean
        Dim TransID As String = ""

        Try
            NewRes = True
            Saved = False
            MsgShown = False

            If m_InfoChanged = False Then
                Saved = True
            ElseIf HaveValidPort() = False Then
                NewRes = False
            ElseIf VerifyData(MsgShown) = False Then
                NewRes = False
            Else
                Me.Cursor = Cursors.WaitCursor

                ' The record starts from InitDefaults values, so any fields not shown on this form
                ' receive defaults before the form values overwrite the rest.
                DevItem = New dbSerialProps
                InitDefaults(DevItem, m_PortNum)
                DevItem.MacNum = m_MacNum
                DevItem.PortNum = m_PortNum
                DevItem.BaudRate = Val(cboBaudRate.SelectedItem)
                DevItem.StopBits = Val(cboStopBits.SelectedItem)
                DevItem.DataBits = Val(cboDataBits.SelectedItem)
                DevItem.Parity = CType(cboParity.SelectedItem, clsItemForList).ItemVal
                DevItem.FlowControl = CType(cboFlowControl.SelectedItem, clsItemForList).ItemVal
                DevItem.MaxConnections = Val(cboMaxConnections.SelectedItem)
                DevItem.ConnectionTimeout = AdjustConnectionTimeout(Val(cboConnectionTimeout.Text))
                DevItem.TcpDataPort = Val(Trim(txtTcpDataPort.Text))
                ' Reads the control port from whichever control is visible, matching the choice
                ' VerifyData validated.
                If (m_HasPortConflict = True) Then
                    DevItem.TcpCtrlPort = Val(Trim(cboTcpCtrlPort.Text))
                Else
                    DevItem.TcpCtrlPort = Val(Trim(txtTcpCtrlPort.Text))
                End If
                ' Each write runs only if the ones before it succeeded; any failure rolls back all
                ' three, so the port record, the device control port and the update flag change
                ' together or not at all.
                If dbAccess.Transaction_Begin(TransID) = False Then
                    NewRes = False
                Else
                    If NewRes AndAlso dbAccess.SerialProps_AddEdit(DevItem) = False Then NewRes = False
                    If NewRes AndAlso dbAccess.SerialProps_SetTcpCtrlPorts(m_MacNum, DevItem.TcpCtrlPort) = False Then NewRes = False
                    If NewRes AndAlso dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False Then NewRes = False
                    If NewRes = False Then
                        dbAccess.Transaction_Rollback()
                    Else
                        Saved = dbAccess.Transaction_Commit()
                        If Saved = True Then
                            ' After commit the text box takes the saved control port and the
                            ' conflict display is cleared, since the saved value has been passed
                            ' to SerialProps_SetTcpCtrlPorts for the whole device. The main form
                            ' is then told the device needs an update.
                            txtTcpCtrlPort.Text = DevItem.TcpCtrlPort
                            SetCtrlPortConflict(False)
                            frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                            SetChangedState(False)
                        End If
                    End If
                End If
            End If
            SaveData = Saved
            Exit Function
        Catch ex As Exception
            NewRes = False
            dbAccess.Transaction_Rollback(TransID)
            Trace.WriteLine(ex.ToString())
            SaveData = Saved
            Exit Function
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Keeps the main form's pending flag, the Apply and Cancel buttons, and m_InfoChanged in step;
    ''' LoadData and a successful save reset all of them to False.
    ''' </summary>
    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
        Try
            frmMaine.DefInstance.SetChangesPending(ChangedState)
            cmdApply.Enabled = ChangedState
            cmdCancel.Enabled = ChangedState
            m_InfoChanged = ChangedState
            SetChangedState = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            SetChangedState = False
        End Try
    End Function

    ''' <summary>
    ''' Shows either the free-entry text box or the combo of existing values with its warning icon,
    ''' never both.
    ''' </summary>
    Private Sub SetCtrlPortConflict(ByVal HasConflict As Boolean)
        Try
            m_HasPortConflict = HasConflict
            txtTcpCtrlPort.Visible = Not (HasConflict)
            cboTcpCtrlPort.Visible = HasConflict
            pbTcpCtrlPort.Visible = HasConflict
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The port number is the zero-based selected tab index, or NO_PORT when there are no tabs. It
    ''' is remembered in the Finally, even on failure, for the next time the form opens.
    ''' </summary>
    Private Function SetCurrentPort() As Boolean
        Try
            m_PortNum = NO_PORT
            If TabControl1.TabCount > 0% AndAlso Not TabControl1.SelectedTab Is Nothing Then m_PortNum = TabControl1.SelectedIndex
            SetCurrentPort = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            SetCurrentPort = False
        Finally
            m_LastPort = m_PortNum
        End Try
    End Function

    ''' <summary>
    ''' The panels are shown only when the device has at least one port tab.
    ''' </summary>
    Private Function SetMainControlStates() As Boolean
        Dim FoundPorts As Boolean
        Try
            FoundPorts = (TabControl1.TabCount > 0%)
            PanelCtrls.Visible = FoundPorts
            PanelButtons.Visible = FoundPorts
            SetMainControlStates = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            SetMainControlStates = False
        End Try
    End Function

    ''' <summary>
    ''' Adds or removes pages at the end until the count matches; a negative request is treated as
    ''' 0. Removed pages are disposed. When the count changed, every page is retitled with its
    ''' one-based number, so growing from 2 to 4 tabs adds pages titled 3 and 4. Tab widths are
    ''' recomputed in the Finally whatever happens.
    ''' </summary>
    Private Function SetNumTabs(ByVal NeedCount As Integer) As Boolean
        Dim CurrentCount As Integer
        Dim CurrentIdx As Integer
        Dim RemPage As TabPage
        Try
            If NeedCount < 0 Then NeedCount = 0

            CurrentCount = TabControl1.TabCount
            If NeedCount > CurrentCount Then
                For CurrentIdx = CurrentCount + 1 To NeedCount
                    ' The integer becomes the new page's text, which is its one-based port number.
                    TabControl1.TabPages.Add(CurrentIdx)
                Next
            ElseIf NeedCount < CurrentCount Then
                For CurrentIdx = CurrentCount To NeedCount + 1 Step -1
                    RemPage = TabControl1.TabPages.Item(CurrentIdx - 1)
                    TabControl1.TabPages.Remove(RemPage)
                    RemPage.Dispose()
                    RemPage = Nothing
                Next
            End If
            If TabControl1.TabCount <> CurrentCount Then
                For CurrentIdx = 1 To TabControl1.TabCount
                    If StrComp(TabControl1.TabPages.Item(CurrentIdx - 1).Text, CurrentIdx, CompareMethod.Binary) <> 0 Then TabControl1.TabPages.Item(CurrentIdx - 1).Text = CurrentIdx
                Next
            End If
            If TabControl1.TabCount = NeedCount Then
                SetNumTabs = True
            Else
                SetNumTabs = False
            End If
            Exit Function
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            SetNumTabs = False
            Exit Function
        Finally
            SetTabPageSize()
        End Try
    End Function

    ''' <summary>
    ''' Divides the control's width evenly across the tabs, minus one scaled pixel, then clamps
    ''' between scaled widths of 24 and 45. At a scale of 1, a width of 400 with 4 tabs gives 99,
    ''' clamped to 45; with 20 tabs it gives 19, raised to 24. With no tabs the maximum width is
    ''' used.
    ''' </summary>
    Private Function SetTabPageSize() As Boolean
        Dim NumTabs As Integer
        Dim ItemWidth As Integer
        Dim MaxWidth As Integer
        Dim MinWidth As Integer
        Dim TabHeight As Integer

        Try
            MinWidth = m_Scaler.ScaleWidthByCurrent(24%)
            MaxWidth = m_Scaler.ScaleWidthByCurrent(45%)
            TabHeight = m_Scaler.ScaleHeightByCurrent(18%)
            ItemWidth = MaxWidth
            NumTabs = TabControl1.TabCount
            If NumTabs > 0 Then
                ItemWidth = (TabControl1.Width \ NumTabs) - m_Scaler.ScaleWidthByCurrent(1)
                If ItemWidth < MinWidth Then
                    ItemWidth = MinWidth
                ElseIf ItemWidth > MaxWidth Then
                    ItemWidth = MaxWidth
                End If
            End If
            TabControl1.ItemSize = New System.Drawing.Size(ItemWidth, TabHeight)
            SetTabPageSize = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            SetTabPageSize = False
        End Try
    End Function

    ''' <summary>
    ''' Called after each rescale, so the button and warning images match the current scaling.
    ''' </summary>
    Private Sub SetupButtonImages()

        Try
            If (m_Scaler.UseLargeImages) Then
                cmdApply.Image = My.Resources.ApplyLarge
                cmdCancel.Image = My.Resources.CancelLarge
                pbTcpCtrlPort.Image = My.Resources.WarningLarge
            Else
                cmdApply.Image = My.Resources.ApplySmall
                cmdCancel.Image = My.Resources.CancelSmall
                pbTcpCtrlPort.Image = My.Resources.WarningSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The three port fields accept at most as many characters as 65535 has, which is 5. Each list
    ''' is rebuilt from scratch with its first entry selected, ready for LoadPortData to choose the
    ''' stored values.
    ''' </summary>
    Private Function SetupControls() As Boolean
        Dim NewCtrl As Integer
        Try
            ToolTip1.SetToolTip(pbTcpCtrlPort, "A single shared value must be used by all serial ports on this device.")
            cboTcpCtrlPort.MaxLength = CStr(CType(2 ^ 16 - 1, Int32)).Length
            txtTcpCtrlPort.MaxLength = CStr(CType(2 ^ 16 - 1, Int32)).Length
            txtTcpDataPort.MaxLength = CStr(CType(2 ^ 16 - 1, Int32)).Length

            cboBaudRate.Items.Clear()
            cboBaudRate.Items.Add(1200)
            cboBaudRate.Items.Add(2400)
            cboBaudRate.Items.Add(4800)
            cboBaudRate.Items.Add(9600)
            cboBaudRate.Items.Add(19200)
            cboBaudRate.Items.Add(38400)
            cboBaudRate.SelectedIndex = 0

            cboStopBits.Items.Clear()
            cboStopBits.Items.Add(1)
            cboStopBits.Items.Add(2)
            cboStopBits.SelectedIndex = 0

            cboDataBits.Items.Clear()
            cboDataBits.Items.Add(7)
            cboDataBits.Items.Add(8)
            cboDataBits.SelectedIndex = 0

            cboParity.Items.Clear()
            cboParity.Items.Add(New clsItemForList(0, "None"))
            cboParity.Items.Add(New clsItemForList(1, "Odd"))
            cboParity.Items.Add(New clsItemForList(2, "Even"))
            cboParity.SelectedIndex = 0

            cboFlowControl.Items.Clear()
            cboFlowControl.Items.Add(New clsItemForList(0, "None"))
            cboFlowControl.Items.Add(New clsItemForList(1, "XOn / XOff"))
            cboFlowControl.Items.Add(New clsItemForList(2, "Hardware"))
            cboFlowControl.SelectedIndex = 0

            cboMaxConnections.Items.Clear()
            For NewCtrl = 1 To 4
                cboMaxConnections.Items.Add(NewCtrl)
            Next
            cboMaxConnections.SelectedIndex = 0

            ' The 301 timeout entries are added between BeginUpdate and EndUpdate so the list is
            ' not redrawn after each one. EndUpdate runs even if filling fails, and such a failure
            ' does not fail the whole setup.
            Try
                cboConnectionTimeout.BeginUpdate()
                cboConnectionTimeout.Items.Clear()
                cboConnectionTimeout.MaxLength = Len(CStr(300))
                For NewCtrl = 0 To 300
                    cboConnectionTimeout.Items.Add(NewCtrl)
                Next
                cboConnectionTimeout.Text = 0
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            Finally
                cboConnectionTimeout.EndUpdate()
            End Try

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            SetupControls = False
        End Try
    End Function

    ''' <summary>
    ''' Runs the checks in a fixed order and stops at the first problem. First each list must have a
    ''' selection, then the timeout is normalised. The control and data ports must then be in range,
    ''' differ from each other, and be unused by other serial ports and by other device features.
    ''' The first problem is shown once and focus moves to the field at fault.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        Dim NewRes As Boolean
        Dim CurrentIdx As Integer
        Dim NewText As String
        Dim LabelText As String
        Dim NewCombo As System.Windows.Forms.ComboBox = Nothing
        Dim FocusCtrl As System.Windows.Forms.Control = Nothing
        Dim NewCtrlPort As Integer
        Dim DataCtrlPort As Integer
        Dim TcpCtrlCtrl As System.Windows.Forms.Control = Nothing
        Dim HasPortConflict As Boolean
        Try
            Me.Cursor = Cursors.WaitCursor
            NewRes = False
            MsgShown = False
            NewText = ""
            HasPortConflict = m_HasPortConflict
            If (HasPortConflict = False) Then
                TcpCtrlCtrl = txtTcpCtrlPort
            Else
                TcpCtrlCtrl = cboTcpCtrlPort
            End If
            ' Looks for the first list with no selection; its label text, with colons removed,
            ' names the setting in the message.
            For CurrentIdx = 1 To 6
                If Len(NewText) = 0 And MsgShown = False Then
                    Select Case CurrentIdx
                        Case 1
                            NewCombo = cboBaudRate
                            LabelText = lblBaudRate.Text
                        Case 2
                            NewCombo = cboStopBits
                            LabelText = lblStopBits.Text
                        Case 3
                            NewCombo = cboParity
                            LabelText = lblParity.Text
                        Case 4
                            NewCombo = cboDataBits
                            LabelText = lblDataBits.Text
                        Case 5
                            NewCombo = cboFlowControl
                            LabelText = lblFlowControl.Text
                        Case 6
                            NewCombo = cboMaxConnections
                            LabelText = lblMaxConnections.Text
                        Case Else
                            NewCombo = Nothing
                            LabelText = ""
                    End Select
                    LabelText = Replace(LabelText, ":", "")
                    If Not NewCombo Is Nothing AndAlso NewCombo.SelectedItem Is Nothing Then
                        NewText = "A valid setting is required for the " & LabelText & "."
                        FocusCtrl = NewCombo
                        Exit For
                    End If
                End If
            Next CurrentIdx
            ' The timeout never fails validation: empty or non-digit text becomes 0, and anything
            ' else is clamped to 0 to 300. The text is written back only when it differs, so no
            ' needless change event fires.
            If Len(NewText) = 0 And MsgShown = False Then
                NewText = Trim(cboConnectionTimeout.Text)
                If NewText.Length = 0 Then
                    NewText = 0
                ElseIf AllDigits(NewText) = False Then
                    NewText = 0
                Else
                    NewText = AdjustConnectionTimeout(NewText)
                End If
                If StrComp(cboConnectionTimeout.Text, NewText, CompareMethod.Binary) <> 0 Then cboConnectionTimeout.Text = NewText
                NewText = ""
            End If
            If Len(NewText) = 0 And MsgShown = False Then

                ' A valid port is written back in normalised form, so 0080 becomes 80 through the
                ' integer conversion.
                NewText = Trim(TcpCtrlCtrl.Text)
                If ValidPort(NewText) = True Then
                    NewCtrlPort = CType(NewText, Int32)
                    TcpCtrlCtrl.Text = NewCtrlPort
                Else
                    NewText = "The TCP Control Port must be a number between " & CStr(PORT_MIN) & " and " & CStr(PORT_MAX) & "."
                    FocusCtrl = TcpCtrlCtrl
                End If
            End If
            If Len(NewText) = 0 And MsgShown = False Then

                NewText = Trim(txtTcpDataPort.Text)
                If ValidPort(NewText) = True Then
                    DataCtrlPort = CType(NewText, Int32)
                    txtTcpDataPort.Text = DataCtrlPort
                Else
                    NewText = "The TCP Data Port must be a number between " & CStr(PORT_MIN) & " and " & CStr(PORT_MAX) & "."
                    FocusCtrl = txtTcpDataPort
                End If
            End If
            If Len(NewText) = 0 And MsgShown = False Then
                ' Both ports hold normalised integers here, so 4001 entered in both fields is
                ' rejected even when one was typed as 04001.
                If NewCtrlPort = DataCtrlPort Then
                    NewText = "The TCP Control and Data Ports cannot be identical."
                    FocusCtrl = txtTcpDataPort
                End If
            End If

            ' Looks up this device's other serial ports, excluding m_PortNum, and reports the
            ' control port first and then the data port.
            If Len(NewText) = 0 And MsgShown = False Then
                If dbAccess.SerialProps_DataPortInUse(m_MacNum, m_PortNum, NewCtrlPort) = True Then
                    NewText = "The TCP Control Port that was entered is used by another serial port on this device.  Please enter a different value."
                    FocusCtrl = TcpCtrlCtrl
                ElseIf dbAccess.SerialProps_DataPortInUse(m_MacNum, m_PortNum, DataCtrlPort) = True Then
                    NewText = "The TCP Data Port that was entered is used by another serial port on this device.  Please enter a different value."
                    FocusCtrl = txtTcpDataPort
                End If
            End If

            If Len(NewText) = 0 And MsgShown = False Then
                ' The same parameters are used for both lookups.
                Dim CheckParams As New AddrCheckParams
                CheckParams.CheckSerial = False
                If dbAccess.Devices_PortInUse(CStr(NewCtrlPort), CheckParams) = True Then
                    NewText = "The TCP Control Port that was entered is already in use by another feature.  Please enter a different value."
                    FocusCtrl = TcpCtrlCtrl
                ElseIf dbAccess.Devices_PortInUse(CStr(DataCtrlPort), CheckParams) = True Then
                    NewText = "The TCP Data Port that was entered is already in use by another feature.  Please enter a different value."
                    FocusCtrl = txtTcpDataPort
                End If
            End If
            If Len(NewText) = 0 And MsgShown = False Then
                NewRes = True
            Else
                If MsgShown = False Then
                    MsgShown = True
                    Me.Cursor = Cursors.Default
                    MsgBox(NewText, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Data")
                End If
                ' Focus moves only to an enabled control; a disabled one cannot take focus.
                If Not (FocusCtrl Is Nothing) AndAlso (FocusCtrl.Enabled) Then FocusCtrl.Focus()
            End If
            VerifyData = NewRes
            Exit Function
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            VerifyData = NewRes
            Exit Function
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function
End Class
