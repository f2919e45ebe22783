''' <summary>
''' Windows Forms dialog that gives checked devices new static IP addresses, switches them to DHCP,
''' or re-sends a saved subnet's mask, gateway and DNS settings to devices already on that subnet.
''' Load fills the mode, mask, subnet and device lists. The Assign click validates everything on the
''' UI thread, then runs AssignAddresses on a pool thread through an asynchronous delegate; that
''' method picks addresses, sends them through clsUDPComm and records each device's result.
''' AssignComplete collects the outputs through EndInvoke, reports them, and either shows a modal
''' reset wait or starts a timed background count that Closing must wait out. The m_AreAssigning,
''' m_IgnoreClicks and m_FormClosing flags gate user input throughout, and worker-side UI updates
''' are marshalled with Invoke or BeginInvoke.
''' </summary>
Friend Class frmAssignIP
   Inherits System.Windows.Forms.Form

   '################################################################################
   '   Constants
   '################################################################################
   Private Const FIRST_AVAIL As String = "< First Available >"

   '################################################################################
   '   Constants for Mode and Subnet ComboBoxes
   '################################################################################
   Private Const MANUAL_SUBNET As Integer = 0
   ''' <summary>
   ''' The mode values are stored as the ItemVal of each cboMode entry, and GetCurrentMode casts
   ''' that stored value back, so it reads the value rather than the list index.
   ''' </summary>
   Private Enum AssignModes
      ''' <summary>
      ''' Only mode that uses the address box, ping checking, range enumeration and the manual
      ''' subnet entry.
      ''' </summary>
      NewIP = 0
      ''' <summary>
      ''' Sends blank address fields with DHCP on and needs no subnet record; the worker receives
      ''' Nothing for the subnet in this mode.
      ''' </summary>
      DHCP = 1
      ''' <summary>
      ''' Keeps each device's current address and re-sends the selected saved subnet's settings;
      ''' FillDeviceList only lists devices whose address lies on that subnet.
      ''' </summary>
      Synch = 2
   End Enum

   '################################################################################
   '   Constants For ListView Sub-Item Indexes (Other than chAddr and chStatus which
   '   have Column Constant Defined)
   '################################################################################
   Private Const TypeCol As Integer = 4

   '################################################################################
   '   Constants for Timer Flash Interval
   '################################################################################
   Private Const FlashOff As Integer = 200
   ''' <summary>
   ''' Paired with FlashOff: TimerFlash_Tick shows the message for 2000 ms, hides it for 200 ms, and
   ''' repeats, so the message is visible most of the time while work runs.
   ''' </summary>
   Private Const FlashOn As Integer = 2000

   '################################################################################
   '   Constant for Ping Time
   '################################################################################
   Private Const PingTimeout As Integer = 5000       '   5 seconds

   '################################################################################
   '   Private Class to Store Information About Devices to Asssign
   '################################################################################
   Private Class AssignIPItem
      ''' <summary>
      ''' Copied from the row text, which FillDeviceList sets to the device MAC; the worker uses it
      ''' for the encryption-key lookup, the reset call and reset tracking.
      ''' </summary>
      Property MacNum As String = ""
      ''' <summary>
      ''' Parsed with Val from the TypeCol sub-item, so text that does not start with a number gives
      ''' 0; the worker uses it to index DEVINFO.
      ''' </summary>
      Property DevType As Integer = 0
      ''' <summary>
      ''' Address the row showed when the run started; Synch mode re-sends it unchanged if it lies
      ''' on the subnet, and every mode hands it to ResetDevice.
      ''' </summary>
      Property CurrentIP As String = ""
      ''' <summary>
      ''' Row whose status cell the worker updates through UpdateItemText, so the worker never reads
      ''' lv1 itself.
      ''' </summary>
      Property lvItem As ListViewItem = Nothing
   End Class

   '################################################################################
   '   Declare Delegates for Marshalling Events and Tasks to UI Thread if Necessary
   '################################################################################
   Private Delegate Function AssignAddrDelegate(ByVal SubnetRec As VoipDataAccess.DataItems.dbSubnet,
                                                ByVal DevItems As List(Of AssignIPItem),
                                                ByVal UsedIPS As HashSet(Of String),
                                                ByVal IgnoredIPS As HashSet(Of String),
                                                ByVal UsePing As Boolean,
                                                ByVal SpecificIP As String,
                                                ByRef CurrMode As AssignModes,
                                                ByRef NeedMoreIP As Boolean,
                                                ByRef PingChanged As Boolean) As Boolean
   ''' <summary>
   ''' Each of these delegates lets the matching method re-post itself to the UI thread when it is
   ''' called from the worker or the completion callback.
   ''' </summary>
   Private Delegate Sub UpdateItemTextDelegate(lvItem As ListViewItem, ItemText As String, ItemColor As Drawing.Color)
   ''' <summary>
   ''' Used by UpdateMsgText with BeginInvoke, so the calling thread does not wait for the label
   ''' change.
   ''' </summary>
   Private Delegate Sub UpdateMsgTextDelegate(MsgText As String, MsgColor As Drawing.Color)
   ''' <summary>
   ''' Used with Invoke, which blocks the calling thread until the end-of-run layout has been
   ''' applied.
   ''' </summary>
   Private Delegate Sub SetEnvStopDelegate()
   ''' <summary>
   ''' Used with Invoke, so the completion callback is held until the modal reset dialog closes.
   ''' </summary>
   Private Delegate Sub WaitForItemsResetDelegate()
   ''' <summary>
   ''' Lets SetIgnoredButton run on the UI thread when called from a thread other than the UI
   ''' thread.
   ''' </summary>
   Private Delegate Sub SetIgnoredButtonDelegate()

   '################################################################################
   '   Members to Save Form Status (Note:  m_AssignByMac Controls Assign Button
   '   Only)
   '################################################################################
   Private m_SingleMac As String
   Private m_AssignByAll As Boolean
   ''' <summary>
   ''' When True the list holds only m_SingleMac, every row stays checked because lv1_ItemCheck
   ''' forces it, and the All and None buttons are disabled.
   ''' </summary>
   Private m_AssignByMac As Boolean
   ''' <summary>
   ''' Suppresses the combo and check handlers while code changes controls in bulk;
   ''' SetupFormControls saves and restores the prior value, so nested calls leave it set.
   ''' </summary>
   Private m_IgnoreClicks As Boolean
   ''' <summary>
   ''' True from SetEnvironmentStart until SetEnvironmentStop or SetEnvironmentNormal; while set,
   ''' button actions, check changes and closing are refused.
   ''' </summary>
   Private m_AreAssigning As Boolean
   ''' <summary>
   ''' Polled by the worker before each device and each candidate address; cleared when a run starts
   ''' and when the form returns to normal.
   ''' </summary>
   Private m_StopPressed As Boolean
   ''' <summary>
   ''' Exposed as TriedAssign; SetEnvironmentStart sets it and nothing in this form clears it.
   ''' </summary>
   Private m_TriedAssign As Boolean
   ''' <summary>
   ''' Handed to frmIPAvailable and read back after it closes, so a later lookup resumes from where
   ''' the last one left off; RefreshSubnetInfo sets it to 0 whenever subnet info is reloaded.
   ''' </summary>
   Private m_InitStartValue As UInt32
   ''' <summary>
   ''' Set once a close is accepted; it blocks further button actions and lets WaitForTimedReset
   ''' leave its loop.
   ''' </summary>
   Private m_FormClosing As Boolean

   '################################################################################
   '   Members to Track Asynchronous Reset
   '################################################################################
   Private m_WaitingForReset As Boolean
   ''' <summary>
   ''' Half-second ticks counted by WaitForTimedReset, capped at 60; read and written only under
   ''' m_ResetLock.
   ''' </summary>
   Private m_ResetCount As Integer
   ''' <summary>
   ''' Background thread running WaitForTimedReset; Closing polls IsAlive on it, and
   ''' StartTimedResetThread reuses it while it is alive.
   ''' </summary>
   Private m_ResetThread As System.Threading.Thread
   ''' <summary>
   ''' Guards m_ResetCount, which the reset thread and StartTimedResetThread both touch.
   ''' </summary>
   Private m_ResetLock As New Object()
   ''' <summary>
   ''' MACs whose reset call succeeded in the current run; SetDeviceResult fills it on the worker. A
   ''' non-empty set after the run triggers the reset wait in AssignComplete.
   ''' </summary>
   Private m_ResetMacs As HashSet(Of String)

   '################################################################################
   '   Member for Additional Ignored IPS Found
   '################################################################################
   Private m_IgnoredOnlyIPS As List(Of String)

   '################################################################################
   '   Member to Handle GUI Scaling
   '################################################################################
   Private m_Scaler As New GuiScaler

   '################################################################################
   '   Member for List View Sorting
   '################################################################################
   Private m_ListSorter As clsListViewSorter

   '################################################################################
   '   Member to Store Delegate for AssignAddresses
   '################################################################################
   Private m_AssignDeleg As AssignAddrDelegate

   ''' <summary>
   ''' Backing field for ChangedMacs; it gathers every MAC changed successfully while the form is
   ''' open, and unlike m_ResetMacs it is not cleared between runs.
   ''' </summary>
   Private _ChangedMacs As HashSet(Of String)

   Public Sub New()
      ' InitializeComponent must run before Load or ScaleControl touch the designer controls.
      MyBase.New()
      InitializeComponent()
   End Sub

   '################################################################################
   '   GUI Scaling Overrides
   '################################################################################
   Protected Overrides Sub ScaleControl(factor As Drawing.SizeF, specified As BoundsSpecified)
      ' Runs when WinForms rescales the form; the scaler records the factor so SetupButtonImages
      ' can choose large or small icons, and the list columns are resized by the same factor.
      Try
         MyBase.ScaleControl(factor, specified)
         m_Scaler.AdjustCurrentFactor(factor)
         SetupButtonImages()
         GuiScaler.ScaleListViewColumns(lv1, factor)
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
   End Sub

   '################################################################################
   '   Procedures for Form
   '################################################################################
   Private Sub frmAssignIP_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

      ' Resets every status flag and collection before any control work, because the control
      ' changes below raise events that read them; m_IgnoreClicks stays True so those handlers
      ' skip their own refresh calls.
      Try
         Me.Cursor = Cursors.WaitCursor

         m_IgnoreClicks = True      '   Ignore Clicks When Form Being Loaded
         m_AreAssigning = False
         m_StopPressed = False
         m_TriedAssign = False
         m_FormClosing = False

         m_WaitingForReset = False
         m_ResetCount = 0
         m_ResetMacs = New HashSet(Of String)

         m_IgnoredOnlyIPS = New List(Of String)

         ' Initial sort is by device name; FillDeviceList reapplies this sorter after each reload.
         m_ListSorter = New clsListViewSorter
         m_ListSorter.ColumnForSort = chName.Index

         ' The placeholder text means that no specific address is requested; cmdAssign turns it
         ' into an empty SpecificIP.
         txtAddress.Text = FIRST_AVAIL

         Me.Icon = My.Resources.BoxGray

         ' The mode list comes first, and its change handler only toggles visibility here. The
         ' mask list must be filled before SetupFormControls, because RefreshSubnetInfo selects a
         ' mask entry by value.
         FillModeList()
         FillMaskList()

         ' One full pass: load subnets, show the selected subnet's settings, then load the devices
         ' that the mode and subnet allow.
         SetupFormControls(True, True, True)
         ' Starts in the idle layout with Assign shown and Stop and Continue hidden.
         Call SetEnvironmentNormal()

         ' Ping checking defaults to on; only NewIP mode reads it.
         chkPing.Checked = True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      Finally
         ' Created in Finally, so the property is never Nothing after Load even if setup threw.
         Me.ChangedMacs = New HashSet(Of String)()
         m_IgnoreClicks = False
         Me.Cursor = Cursors.Default
      End Try

   End Sub
   ''' <summary>
   ''' Tells the caller whether at least one run was started, whatever its outcome.
   ''' </summary>
   Public ReadOnly Property TriedAssign As Boolean
      Get
         Return m_TriedAssign
      End Get
   End Property
   ''' <summary>
   ''' Refuses to close during a run. Otherwise, if a timed-reset thread is still counting, the form
   ''' shows the wait message and pumps messages in 50 ms sleeps until that thread ends. Because
   ''' m_FormClosing is now set, the thread ends once its count reaches 60 ticks, which is 30 s
   ''' after the last StartTimedResetThread.
   ''' </summary>
   Private Sub frmAssignIP_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

      Try
         If m_AreAssigning Then
            e.Cancel = True
         Else
            m_FormClosing = True
            ' m_WaitingForReset stops a Closing raised again from inside the DoEvents loop from
            ' starting a second wait.
            If Not m_WaitingForReset AndAlso m_ResetThread IsNot Nothing Then
               If m_ResetThread.IsAlive Then
                  SetEnvironmentWaitForTimedReset()
                  While m_ResetThread.IsAlive
                     Threading.Thread.Sleep(50)
                     ' DoEvents keeps painting and the flashing message running while the UI
                     ' thread waits.
                     Application.DoEvents()
                  End While
                  ' The flash timer was started by SetEnvironmentWaitForTimedReset and is stopped
                  ' once the wait is over.
                  TimerFlash.Enabled = False
               End If
               m_ResetThread = Nothing
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub

   '################################################################################
   '   Procedures for Mode ComboBox
   '################################################################################
   Private Sub cboMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboMode.SelectedIndexChanged

      Try
         ' Any mode change discards the ignored-only addresses collected by an earlier run,
         ' because they came from a search under other settings.
         ClearIgnoredIPS()
         Select Case GetCurrentMode()

            ' DHCP needs no subnet, so every subnet and address field is hidden and the note
            ' explains the prerequisite.
            Case AssignModes.DHCP
               cmdNew.Visible = False
               cmdEdit.Visible = False
               cmdLookup.Visible = False
               lblSubnet.Visible = False
               cboSubnet.Visible = False
               lblAddress.Visible = False
               txtAddress.Visible = False
               lblNetMask.Visible = False
               lblGateway.Visible = False
               lblPreDNS.Visible = False
               lblAltDNS.Visible = False
               cboNetMask.Visible = False
               txtGateway.Visible = False
               txtPreDNS.Visible = False
               txtAltDNS.Visible = False
               chkPing.Visible = False
               lblDHCP.Visible = True
               lblDHCP.ForeColor = WORK_COLOR
               lblDHCP.Text = "Note:  When possible, static addresses are recommended over DHCP." & vbNewLine & vbNewLine & "The DHCP Server must be available before proceeding."
               cmdAssign.Text = "&Assign"

            ' Synch shows the subnet and its settings but not the address box, Lookup or ping,
            ' because each device keeps its current address.
            Case AssignModes.Synch
               cmdNew.Visible = True
               cmdEdit.Visible = True
               cmdLookup.Visible = False
               lblSubnet.Visible = True
               cboSubnet.Visible = True
               lblAddress.Visible = False
               txtAddress.Visible = False
               lblNetMask.Visible = True
               lblGateway.Visible = True
               lblPreDNS.Visible = True
               lblAltDNS.Visible = True
               cboNetMask.Visible = True
               txtGateway.Visible = True
               txtPreDNS.Visible = True
               txtAltDNS.Visible = True
               chkPing.Visible = False
               lblDHCP.Visible = False
               lblDHCP.Text = ""
               cmdAssign.Text = "S&ynchronize"

            ' NewIP mode shows every field, including the address box, Lookup and the ping option.
            Case Else
               cmdNew.Visible = True
               cmdEdit.Visible = True
               cmdLookup.Visible = True
               lblSubnet.Visible = True
               cboSubnet.Visible = True
               lblAddress.Visible = True
               txtAddress.Visible = True
               lblNetMask.Visible = True
               lblGateway.Visible = True
               lblPreDNS.Visible = True
               lblAltDNS.Visible = True
               cboNetMask.Visible = True
               txtGateway.Visible = True
               txtPreDNS.Visible = True
               txtAltDNS.Visible = True
               chkPing.Visible = True
               lblDHCP.Visible = False
               lblDHCP.Text = ""
               cmdAssign.Text = "&Assign"

         End Select

         '   Do Not Try to Update the Form in the Middle of an Expected Group of Changes
         If Not m_IgnoreClicks Then
            ' Full refill, because the manual subnet entry exists only in NewIP mode and the
            ' device filter depends on the mode.
            Call SetupFormControls(True, True, True)
         End If

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub

   '################################################################################
   '   Procedures for Subnet ComboBox
   '################################################################################
   Private Sub cboSubnet_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSubnet.SelectedIndexChanged

      Try
         ' A new subnet makes the collected ignored-only addresses stale, so they are cleared and
         ' the Ignored button is hidden.
         Call ClearIgnoredIPS()
         If Not m_IgnoreClicks Then
            ' Only the subnet fields are refreshed, and the subnet is flagged as changed;
            ' SetupFormControls then reloads devices only in Synch mode, where the list depends on
            ' the subnet.
            Call SetupFormControls(False, True, False, True)
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub

   '################################################################################
   '   Procedures for All Button
   '################################################################################
   Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click

      Try
         If Not m_AreAssigning And Not m_FormClosing Then
            ' Does nothing when every row is already checked.
            If lv1.CheckedItems.Count <> lv1.Items.Count Then
               Try
                  ' Suppresses lv1_ItemChecked for each row; the address label is refreshed once
                  ' in Finally.
                  m_IgnoreClicks = True
                  ' BeginUpdate and EndUpdate keep the list from repainting once per row.
                  lv1.BeginUpdate()
                  Dim lvItem As ListViewItem
                  For Each lvItem In lv1.Items
                     If Not lvItem.Checked Then
                        lvItem.Checked = True
                     End If
                  Next
               Catch ex As Exception
                  Trace.WriteLine(ex.ToString)
               Finally
                  lv1.EndUpdate()
                  m_IgnoreClicks = False
                  Call RefreshAddressLabel()
               End Try
            End If
         End If

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub

   '################################################################################
   '   Procedures for Assign Button
   '################################################################################
   Private Sub cmdAssign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAssign.Click

      Dim Msg As String
      Dim Caption As String
      Dim ResetRequired As Boolean
      Dim MaskWorks As Boolean
      Dim UsePing As Boolean
      Dim SpecificIP As String
      Dim lNum As UInt32
      Dim ValsChecked As Boolean
      Dim CurrMode As AssignModes
      Dim SubnetCreated As Boolean
      Dim DevItem As AssignIPItem
      Dim lvitem As ListViewItem
      Dim AsyncResult As IAsyncResult = Nothing
      Dim lIPAddr As Net.IPAddress
      Dim SubnetRec As VoipDataAccess.DataItems.dbSubnet = Nothing
      Dim NewRange As VoipDataAccess.DataItems.dbIPRange
      Dim UsedIPS As HashSet(Of String) = Nothing
      Dim IgnoredIPS As HashSet(Of String) = Nothing
      Dim AssignDevs As List(Of AssignIPItem) = Nothing
      Dim NetRanges As List(Of VoipDataAccess.DataItems.dbIPRange) = Nothing
      Dim FailDict As Dictionary(Of String, VoipDataAccess.DataItems.dbFailover) = Nothing

      ' Validation is a chain of If MaskWorks blocks. Each check runs only while all earlier ones
      ' passed, and each failure restores the cursor and shows its own message, so at most one
      ' error is reported per click.
      Try
         If Not m_AreAssigning And Not m_FormClosing Then
            MaskWorks = True     '   Assume Unless Proven Otherwise
            SpecificIP = ""
            UsePing = False
            ResetRequired = False

            Me.Cursor = Cursors.WaitCursor

            '   No Sort Option for Processing
            lv1.ListViewItemSorter = Nothing

            '   Reference Holder for Items (Only Checked Have Pointer Saved)
            AssignDevs = New List(Of AssignIPItem)

            '   Clear Devices Found to Reset
            Call m_ResetMacs.Clear()

            '################################################################################
            '   Validate All Settings Before Allowing New Address Assignments
            '################################################################################
            If m_IgnoredOnlyIPS Is Nothing Then
               m_IgnoredOnlyIPS = New List(Of String)
            Else
               ' Ignored-only addresses from an earlier run are dropped, because this run collects
               ' its own.
               Call ClearIgnoredIPS()     '   Sets IGNORED Button as Appropriate
            End If

            '   Can Only Assign Addresses if Mode is Defined
            If MaskWorks Then
               ' With nothing selected there is no mode to run, so the click stops here.
               If cboMode.SelectedItem IsNot Nothing Then
                  CurrMode = GetCurrentMode()
               Else
                  MaskWorks = False
                  Me.Cursor = Cursors.Default
                  Msg = "A valid assignment mode must be selected."
                  MsgBox(Msg, MsgBoxStyle.Exclamation, "Mode Required")
               End If
            End If

            '   Use Ping Checking Only if Assigning New Addresses
            If MaskWorks Then
               ' Ping checking only applies to new addresses; in DHCP and Synch modes UsePing
               ' stays False.
               If CurrMode = AssignModes.NewIP Then
                  UsePing = chkPing.Checked
               End If
            End If

            '   Can Only Process Devices if Some are Checked
            If MaskWorks Then
               ' Snapshot of the checked rows, taken on the UI thread, so the worker gets plain
               ' values and row references instead of reading lv1.
               For Each lvitem In lv1.Items
                  If lvitem.Checked Then
                     DevItem = New AssignIPItem
                     DevItem.MacNum = lvitem.Text
                     ' Val reads the leading number of the text, for example "12" gives 12 and
                     ' empty text gives 0.
                     DevItem.DevType = CInt(Val(lvitem.SubItems(TypeCol).Text))
                     DevItem.CurrentIP = lvitem.SubItems(chAddr.Index).Text
                     DevItem.lvItem = lvitem
                     AssignDevs.Add(DevItem)
                  End If
               Next
               ' An empty snapshot means nothing is checked, so the user is asked to select
               ' devices.
               If AssignDevs.Count = 0 Then
                  MaskWorks = False
                  Me.Cursor = Cursors.Default
                  Msg = "Please select the devices that you would like to modify."
                  MsgBox(Msg, MsgBoxStyle.Exclamation, "Devices Required")
               End If
            End If

            '   Determine If Failover Is Configured for Any Selected Device if Using DHCP Mode
            If CurrMode = AssignModes.DHCP Then
               If MaskWorks Then
                  ' This only sets ResetRequired, which adds a failover note to the confirmation;
                  ' if the failover lookup fails or returns nothing, DHCP proceeds without the
                  ' note.
                  If (dbAccess.Failover_GetAll(FailDict)) AndAlso
                     (FailDict IsNot Nothing) AndAlso
                     (FailDict.Count > 0) Then
                     Dim DevCheckItem As AssignIPItem
                     For Each DevCheckItem In AssignDevs
                        If FailDict.ContainsKey(DevCheckItem.MacNum) Then
                           ResetRequired = True
                           Exit For          '   Only Need First Match to Confirm Reset Required
                        End If
                     Next
                  End If
               End If
            Else   '   Check if Mode Other Than DHCP to be IP Network Related
               '################################################################################
               '   Get Subnet Record Selected in ComboBox
               '################################################################################
               If MaskWorks Then
                  ' Every mode other than DHCP needs a subnet to take settings from.
                  If cboSubnet.SelectedItem Is Nothing Then
                     MaskWorks = False
                     Me.Cursor = Cursors.Default
                     Msg = "A valid subnet must be selected."
                     MsgBox(Msg, MsgBoxStyle.Exclamation, "Subnet Required")
                  Else
                     ' The rest of validation writes the mask, gateway, DNS and ranges into the
                     ' record returned by Clone, and that record is passed to the worker.
                     SubnetRec = CType(cboSubnet.SelectedItem, VoipDataAccess.DataItems.dbSubnet).Clone()
                     ' SubnetID 0 is the manual entry (MANUAL_SUBNET) that FillSubnetList adds
                     ' only in NewIP mode; its settings come from the editable fields rather than
                     ' the database.
                     If CBool(SubnetRec.SubnetID = 0) Then
                        SubnetCreated = True
                        ' A manual entry is refused in any mode other than NewIP.
                        If Not CBool(CurrMode = AssignModes.NewIP) Then
                           MaskWorks = False
                           Me.Cursor = Cursors.Default
                           Msg = "A valid subnet must be selected."
                           MsgBox(Msg, MsgBoxStyle.Exclamation, "Subnet Required")
                        Else
                           ' If no mask is selected the record keeps its existing NetMask, and
                           ' ValidSubnetMask below decides whether that is usable.
                           If cboNetMask.SelectedItem IsNot Nothing Then
                                SubnetRec.CIDR = CInt(CType(cboNetMask.SelectedItem, clsItemForStrList).ItemTag)
                                SubnetRec.NetMask = CType(cboNetMask.SelectedItem, clsItemForStrList).ItemVal
                           End If
                           SubnetRec.Gateway = Trim(txtGateway.Text)
                           SubnetRec.DNS1 = Trim(txtPreDNS.Text)
                           SubnetRec.DNS2 = Trim(txtAltDNS.Text)
                        End If
                     Else
                        '   Clear Undefined Addresses of Existing Subnet
                        If Not VoipDeviceInfo.DeviceSupport.IsDefinedAddress(SubnetRec.Gateway) Then
                           SubnetRec.Gateway = String.Empty
                        End If
                        If Not VoipDeviceInfo.DeviceSupport.IsDefinedAddress(SubnetRec.DNS1) Then
                           SubnetRec.DNS1 = String.Empty
                        End If
                        If Not VoipDeviceInfo.DeviceSupport.IsDefinedAddress(SubnetRec.DNS2) Then
                           SubnetRec.DNS2 = String.Empty
                        End If
                     End If
                  End If
               End If

               '################################################################################
               '   A Net Mask Can Now Be Assigned, Verify that it is Legitimate
               '################################################################################
               If MaskWorks Then
                  ' The mask is checked before the network address is computed from it.
                  If Not ValidSubnetMask(SubnetRec.NetMask) Then
                     MaskWorks = False
                     Me.Cursor = Cursors.Default
                     Msg = "The mask for the subnet is invalid."
                     MsgBox(Msg, MsgBoxStyle.Exclamation, "Invalid Subnet Mask")
                  End If
               End If

               '################################################################################
               '   If Creating New Subnet, Check to See if Subnet Assigned by Network Address
               '################################################################################
               If MaskWorks Then
                  ' A manual subnet has no stored network address, so it is derived from the
                  ' address typed in the box.
                  If SubnetCreated Then
                     Dim s As String = Trim(txtAddress.Text)
                     Dim IP As Net.IPAddress
                     Dim mask As Net.IPAddress
                     If Nortavio.Common.IPSupport.ValidIPFormat(s) Then
                        s = FixIP(s)
                        txtAddress.Text = s
                        IP = Net.IPAddress.Parse(s)
                        mask = Net.IPAddress.Parse(SubnetRec.NetMask)
                        IP = Nortavio.Common.IPSupport.GetNetworkAddress(IP, mask)
                        If IP IsNot Nothing Then
                           s = IP.ToString
                           If ValidSubnet(s) Then
                              SubnetRec.Subnet = s
                              SubnetRec.SeqNum = VoipDeviceInfo.DeviceSupport.BuildIPSeq(s)
                           End If
                        End If
                     End If
                     ' Subnet stays blank when the typed address was malformed or the masked
                     ' result failed ValidSubnet.
                     If String.IsNullOrWhiteSpace(SubnetRec.Subnet) Then
                        MaskWorks = False
                        Me.Cursor = Cursors.Default
                        Msg = "A valid IP Address is required to compute the subnet."
                        MsgBox(Msg, MsgBoxStyle.Exclamation, "Invalid Subnet")
                     End If
                  End If
               End If

               '   Calculate Address Values if Not Previously Done
               If MaskWorks Then
                  ' The address values are computed here, before AddressOnSubnet and MaxRangeValue
                  ' are used below.
                  If Not SubnetRec.ValuesComputed Then
                     If Not SubnetRec.ComputeAddressValues Then
                        MaskWorks = False
                        Me.Cursor = Cursors.Default
                        Msg = "The subnet settings could not be calculated."
                        MsgBox(Msg, MsgBoxStyle.Exclamation, "Data Error")
                     End If
                  End If
               End If

               '################################################################################
               '   Gateway IP Address is Optional, But, Must Be Valid and Inside Netmask if Used
               '################################################################################
               If MaskWorks Then
                  ' The gateway is optional, so a blank one skips these checks.
                  If Not String.IsNullOrWhiteSpace(SubnetRec.Gateway) Then
                     If Not ValidIPString(SubnetRec.Gateway) Then
                        MaskWorks = False
                        Me.Cursor = Cursors.Default
                        Msg = "The gateway for the subnet is invalid."
                        MsgBox(Msg, MsgBoxStyle.Exclamation, "Invalid Gateway")
                     Else
                        ' Only a manual subnet's fields are normalised and written back to the
                        ' boxes; a saved subnet's values are used as stored.
                        If SubnetCreated Then
                           SubnetRec.Gateway = FixIP(SubnetRec.Gateway)
                           txtGateway.Text = SubnetRec.Gateway
                        End If
                        ' The gateway must lie on the subnet.
                        If Not SubnetRec.AddressOnSubnet(SubnetRec.Gateway) Then
                           MaskWorks = False
                           Me.Cursor = Cursors.Default
                           Msg = "The gateway is not a valid IP Address on this subnet."
                           MsgBox(Msg, MsgBoxStyle.Exclamation, "Invalid Gateway")
                        End If
                     End If
                  End If
               End If

               '################################################################################
               '   Preferred DNS Server is Optional, But, Must Be Valid IP Address if Used
               '################################################################################
               If MaskWorks Then
                  ' The preferred DNS is optional and only its format is checked; it is not
                  ' required to be on the subnet.
                  If Not String.IsNullOrWhiteSpace(SubnetRec.DNS1) Then
                     If Not ValidIPString(SubnetRec.DNS1) Then
                        MaskWorks = False
                        Me.Cursor = Cursors.Default
                        Msg = "The preferred DNS server for the subnet is invalid."
                        MsgBox(Msg, MsgBoxStyle.Exclamation, "Invalid DNS Server")
                     Else
                        If SubnetCreated Then
                           SubnetRec.DNS1 = FixIP(SubnetRec.DNS1)
                           txtPreDNS.Text = SubnetRec.DNS1
                        End If
                     End If
                  End If
               End If

               '################################################################################
               '   Alternate DNS Server is Optional, But, Must Be Valid IP Address if Used
               '################################################################################
               If MaskWorks Then
                  ' The alternate DNS follows the same rules as the preferred one.
                  If Not String.IsNullOrWhiteSpace(SubnetRec.DNS2) Then
                     If Not ValidIPString(SubnetRec.DNS2) Then
                        MaskWorks = False
                        Me.Cursor = Cursors.Default
                        Msg = "The alternate DNS server for the subnet is invalid."
                        MsgBox(Msg, MsgBoxStyle.Exclamation, "Invalid DNS Server")
                     Else
                        If SubnetCreated Then
                           SubnetRec.DNS2 = FixIP(SubnetRec.DNS2)
                           txtAltDNS.Text = SubnetRec.DNS2
                        End If
                     End If
                  End If
               End If

               '################################################################################
               '   If Not Synchronizing or Setting DHCP
               '################################################################################
               If MaskWorks Then
                  ' Inside the non-DHCP branch this test leaves only NewIP, so the blocks below,
                  ' including their repeated Synch tests, run only when new addresses are being
                  ' assigned.
                  If CurrMode <> AssignModes.Synch Then
                     '################################################################################
                     '   Get Address Ranges for Existing Subnet
                     '################################################################################
                     If MaskWorks Then
                        ' A saved subnet needs at least one stored range to enumerate; a manual
                        ' subnet instead gets one range built from the typed address further down.
                        If Not SubnetCreated Then
                           If Not dbAccess.IPRanges_GetAll(SubnetRec.SubnetID,
                                                           NetRanges) Then
                              MaskWorks = False
                              Me.Cursor = Cursors.Default
                              Msg = "A data error occured while getting the address ranges."
                              MsgBox(Msg, MsgBoxStyle.Exclamation, "Data Error")
                           ElseIf NetRanges.Count = 0 Then
                              MaskWorks = False
                              Me.Cursor = Cursors.Default
                              Msg = "IP Address ranges must be defined for this subnet."
                              MsgBox(Msg, MsgBoxStyle.Exclamation, "IP Ranges Required")
                           Else
                              SubnetRec.DefinedRanges = NetRanges
                           End If
                        End If
                     End If

                     '################################################################################
                     '   If Not Synchronizing, a Specific Address May be Requested
                     '################################################################################
                     If MaskWorks Then
                        If CurrMode <> AssignModes.Synch Then
                           ' A blank box also means no specific address; only non-blank text is
                           ' examined.
                           If Not String.IsNullOrWhiteSpace(txtAddress.Text) Then
                              SpecificIP = Trim(txtAddress.Text)
                              ' The placeholder compares case-insensitively. When it matches, the
                              ' worker starts from the first range value.
                              If StrComp(SpecificIP, FIRST_AVAIL, CompareMethod.Text) = 0 Then
                                 SpecificIP = String.Empty
                              ElseIf Not ValidIPString(SpecificIP) Then
                                 MaskWorks = False
                                 Me.Cursor = Cursors.Default
                                 Msg = "The IP Address that was entered is invalid."
                                 MsgBox(Msg, MsgBoxStyle.Exclamation, "Invalid Address")
                              ElseIf Not SubnetRec.AddressOnSubnet(SpecificIP) Then
                                 MaskWorks = False
                                 Me.Cursor = Cursors.Default
                                 Msg = "The IP Address is not a valid address on this subnet."
                                 MsgBox(Msg, MsgBoxStyle.Exclamation, "Invalid Address")
                              Else
                                 '################################################################################
                                 '   Verify Address is Not for PC (Server Program) On Local Machine
                                 '################################################################################
                                 If AssignDevs.Count = 1 Then
                                    ' With one device the typed address is the exact address to
                                    ' give. With several it is only a start point, so this
                                    ' local-PC check and the duplicate check below run only for a
                                    ' single device; for every candidate, the worker separately
                                    ' skips this PC's address.
                                    lIPAddr = clsNetInterface.GetLocalIPAddress()
                                    If SpecificIP = lIPAddr.ToString Then
                                       MaskWorks = False
                                       Me.Cursor = Cursors.Default
                                       Msg = "The IP Address of this PC cannot be used for asssignment."
                                       MsgBox(Msg, MsgBoxStyle.Exclamation, "Invalid Address")
                                    End If
                                 End If
                                 '################################################################################
                                 '   If Address is Valid and New Subnet then Define Range Starting at Address
                                 '################################################################################
                                 If MaskWorks Then
                                    ' For a manual subnet the single range runs from the typed
                                    ' address up to MaxRangeValue. A saved subnet keeps its stored
                                    ' ranges, and the typed address only sets where the worker
                                    ' starts enumerating. A conversion result of 0 adds no range.
                                    lNum = Nortavio.Common.IPSupport.IPStringToUInt32(SpecificIP)
                                    If SubnetCreated And lNum > 0 Then
                                       NewRange = New VoipDataAccess.DataItems.dbIPRange
                                       NewRange.RangeID = 1
                                       NewRange.MinAddress = lNum
                                       NewRange.MaxAddress = SubnetRec.MaxRangeValue
                                       SubnetRec.DefinedRanges = New List(Of VoipDataAccess.DataItems.dbIPRange)
                                       SubnetRec.DefinedRanges.Add(NewRange)
                                    End If
                                 End If
                              End If
                           End If
                        End If
                     End If

                     '################################################################################
                     '   If Not Synchronizing, Must Get All In Use IP Addresses for Checking
                     '################################################################################
                     If MaskWorks Then
                        If CurrMode <> AssignModes.Synch Then
                           ' UsedIPS holds the addresses the database reports as used, and
                           ' IgnoredIPS the subset that is only marked ignored. The worker skips
                           ' every used address and records the ignored ones for the Ignored
                           ' button.
                           If Not dbAccess.Devices_GetAllUsedIP(UsedIPS) Then
                              MaskWorks = False
                              Me.Cursor = Cursors.Default
                              Msg = "Failed to obtain all data required for asssignment."
                              MsgBox(Msg, MsgBoxStyle.Exclamation, "Data Error")
                           Else
                              Call dbAccess.Devices_GetIgnoredOnlyIP(IgnoredIPS)
                           End If
                        End If
                     End If

                     '################################################################################
                     '   If IP Address Typed In Box, It Must Be Available
                     '################################################################################
                     If MaskWorks Then
                        If CurrMode <> AssignModes.Synch Then
                           ' The availability check runs only for a single device with a typed
                           ' address; for several devices, used addresses are skipped during
                           ' enumeration.
                           If Not String.IsNullOrWhiteSpace(SpecificIP) Then
                              If AssignDevs.Count = 1 Then
                                 If UsedIPS.Contains(SpecificIP) Then
                                    ' A used address that is not merely ignored is refused
                                    ' outright; an ignored-only address can be taken over after
                                    ' the user confirms.
                                    If Not IgnoredIPS.Contains(SpecificIP) Then   '   First See If Used as Active
                                       MaskWorks = False
                                       Me.Cursor = Cursors.Default
                                       Msg = "The entered IP Address is already used by another device."
                                       MsgBox(Msg, MsgBoxStyle.Exclamation, "Duplicate Address")
                                    Else     '   See if User wants to Use an Ignored Address (Possibly Another Device on Network)
                                       Me.Cursor = Cursors.Default
                                       Msg = "The entered IP Address may be used by another device on the network.  " &
                                             "Do you want to assign this address to the selected device anyway?"
                                       If MsgBox(Msg, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Exclamation Or MsgBoxStyle.Question, "Possible Duplicate Address") <> MsgBoxResult.Yes Then
                                          MaskWorks = False
                                       Else     '   Clear Ignored Address Before Assignment
                                          ' The ignored flag is cleared in the database first. The
                                          ' address is then removed from both sets so the worker
                                          ' will not skip it, and ValsChecked skips the second
                                          ' confirmation because the user has already answered
                                          ' one.
                                          If Not dbAccess.Boxes_ClearIgnoredIP(SpecificIP) Then
                                             MaskWorks = False
                                             Me.Cursor = Cursors.Default
                                             Msg = "Failed to clear the selected address for assignment."
                                             MsgBox(Msg, MsgBoxStyle.Exclamation, "Data Error")
                                          Else
                                             UsedIPS.Remove(SpecificIP)
                                             IgnoredIPS.Remove(SpecificIP)
                                             ValsChecked = True
                                          End If
                                       End If
                                    End If
                                 End If
                              End If
                           End If
                        End If
                     End If
                  End If
               End If
            End If

            '################################################################################
            '   All Data Validated, Confirm with User Before Proceeding (if not re-used)
            '################################################################################
            If MaskWorks And Not ValsChecked Then
               ' The wording depends on the mode, and DHCP adds the failover note when
               ' ResetRequired is set.
               Select Case CurrMode
                  Case AssignModes.DHCP
                     Msg = "Set the selected devices to use DHCP?"
                     If ResetRequired Then
                        Msg &= "  Please note that this will disable the failover system feature if necessary."
                     End If
                     Caption = "Set to DHCP"
                  Case AssignModes.Synch
                     Msg = "Synchronize network settings on the selected devices?"
                     Caption = "Synchronize Settings"
                  Case Else
                     Msg = "Assign new IP addresses to the selected devices?"
                     Caption = "Assign Addresses"
               End Select
               Me.Cursor = Cursors.Default
               ' DefaultButton2 makes No the default button, so pressing Enter does not start a
               ' run.
               If MsgBox(Msg, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Exclamation Or MsgBoxStyle.Question, Caption) <> MsgBoxResult.Yes Then
                  MaskWorks = False
               End If
            End If

            '################################################################################
            '   Start Asynchronous Thread to Complete Assignment
            '################################################################################
            If MaskWorks Then
               Try
                  Me.Cursor = Cursors.WaitCursor
                  Call SetEnvironmentStart(CurrMode)
                  ' The delegate is kept in a field because AssignComplete must call EndInvoke on
                  ' the same instance.
                  m_AssignDeleg = AddressOf AssignAddresses
                  ' BeginInvoke runs AssignAddresses on a thread-pool thread and then calls
                  ' AssignComplete. The two False values seed NeedMoreIP and PingChanged, whose
                  ' final values come back through EndInvoke. SubnetRec, UsedIPS and IgnoredIPS
                  ' are still Nothing in DHCP mode.
                  AsyncResult = m_AssignDeleg.BeginInvoke(SubnetRec, AssignDevs, UsedIPS, IgnoredIPS, UsePing, SpecificIP, CurrMode, False, False, AddressOf AssignComplete, Nothing)
               Catch ex As Exception
                  Trace.WriteLine(ex.ToString)
               End Try
               ' A Nothing result means BeginInvoke threw, so no callback will call
               ' SetEnvironmentStop; the failure is reported and the layout is ended here instead.
               If AsyncResult Is Nothing Then
                  Select Case CurrMode
                     Case AssignModes.DHCP
                        Call UpdateMsgText("The selected devices could not be set to use DHCP at this time.", FAIL_COLOR)
                     Case AssignModes.Synch
                        Call UpdateMsgText("Network settings could not by synchronized at this time.", FAIL_COLOR)
                     Case Else
                        Call UpdateMsgText("IP Addresses could not be assigned at this time.", FAIL_COLOR)
                  End Select
                  Call SetEnvironmentStop()
               End If
            End If
         End If

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      Finally
         ' The cursor is restored on every path, including validation failures and a started run.
         Me.Cursor = Cursors.Default
      End Try

   End Sub

   '################################################################################
   '   Procedures for Close Button
   '################################################################################
   Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click

      Try
         ' Closing is refused while a run is active or a close is already under way.
         If Not m_AreAssigning And Not m_FormClosing Then
            Me.Close()
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub

   '################################################################################
   '   Procedures for Continue Button
   '################################################################################
   Private Sub cmdContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContinue.Click

      Try
         Dim ExitForm As Boolean

         ' Continue appears only after SetEnvironmentStop. Reloading the devices keeps the check
         ' marks by MAC, shows fresh database values and leaves every status cell blank.
         m_AreAssigning = False
         Call SetupFormControls(False, False, True)

         ExitForm = False
         ' The form closes by itself when the reload leaves no devices, except in Synch mode,
         ' where an empty list can simply reflect the selected subnet.
         If lv1.Items.Count = 0 Then
            If GetCurrentMode() <> AssignModes.Synch Then
               ExitForm = True
            End If
         End If

         If ExitForm Then
            Me.Close()
         Else
            ' SetEnvironmentNormal also shows the Ignored button if this run collected
            ' ignored-only addresses.
            Call SetEnvironmentNormal()
         End If

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub

   '################################################################################
   '   Procedures for Edit Button
   '################################################################################
   Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click

      Try
         Dim mySubnet As VoipDataAccess.DataItems.dbSubnet
         Dim frmMySub As frmSubnet
         Dim ResultSubnet As VoipDataAccess.DataItems.dbSubnet

         If Not m_AreAssigning And Not m_FormClosing Then
            If cboSubnet.SelectedItem IsNot Nothing Then
               mySubnet = CType(cboSubnet.SelectedItem, VoipDataAccess.DataItems.dbSubnet)
               ' Only saved subnets can be edited. After a save, the subnet list reloads with the
               ' edited subnet selected and its fields refreshed, and the main window refreshes if
               ' devices or identity changed.
               If mySubnet.SubnetID <> 0 Then
                  frmMySub = New frmSubnet
                  frmMySub.SubnetID = mySubnet.SubnetID
                  frmMySub.LockActive = True
                  frmMySub.ShowDialog(Me)
                  ResultSubnet = frmMySub.ResultObj
                  If ResultSubnet IsNot Nothing Then
                     ' DoFillDevices is False, so devices reload only when the selection changed
                     ' while in Synch mode.
                     Call SetupFormControls(True, True, False, False, ResultSubnet.SubnetID)
                     frmMaine.DefInstance.UpdateSubnetDesc(ResultSubnet)
                  End If
                  If frmMySub.AnyDeviceModified Or frmMySub.IdentityChanged Then
                     frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
                  End If
                  ' The dialog is disposed here after its results have been read.
                  frmMySub.Dispose()
                  frmMySub = Nothing
               End If
            End If
         End If

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub

   '################################################################################
   '   Procedures for New Subnet Button
   '################################################################################
   Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click

      Try
         Dim frmMySub As frmSubnet
         Dim ResultSubnet As VoipDataAccess.DataItems.dbSubnet

         If Not m_AreAssigning And Not m_FormClosing Then
            ' A frmSubnet opened with ID 0 creates a new subnet; on success the list reloads with
            ' the new subnet selected and the main window refreshes.
            frmMySub = New frmSubnet
            frmMySub.SubnetID = 0
            frmMySub.LockActive = True
            frmMySub.ShowDialog()
            ResultSubnet = frmMySub.ResultObj
            If ResultSubnet IsNot Nothing Then
               Call SetupFormControls(True, True, False, False, ResultSubnet.SubnetID)
               frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
            End If
            frmMySub.Dispose()
         End If

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub

   '################################################################################
   '   Procedures for None Button
   '################################################################################
   Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click

      Try
         If Not m_AreAssigning And Not m_FormClosing Then
            ' Does nothing when no row is checked.
            If lv1.CheckedItems.Count > 0 Then
               Try
                  ' Per-row label refreshes are suppressed and done once in Finally.
                  m_IgnoreClicks = True
                  lv1.BeginUpdate()
                  Dim lvItem As ListViewItem
                  For Each lvItem In lv1.Items
                     If lvItem.Checked Then
                        lvItem.Checked = False
                     End If
                  Next
               Catch ex As Exception
                  Trace.WriteLine(ex.ToString)
               Finally
                  lv1.EndUpdate()
                  m_IgnoreClicks = False
                  Call RefreshAddressLabel()
               End Try
            End If
         End If

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub

   '################################################################################
   '   Procedures for Ignored Button
   '################################################################################
   Private Sub cmdIgnored_Click(sender As Object, e As EventArgs) Handles cmdIgnored.Click

      Dim i As Integer    '   Use Enumeration in Reverse Order (Items Removed)
      Dim IPAddr As String

      Try
         If Not m_AreAssigning And Not m_FormClosing Then
            ' frmIPAdditional receives a copy made by ToList. Addresses it reports in ClearedIPS
            ' are removed here in reverse index order, so RemoveAt never shifts entries still to
            ' be visited; for example, removing index 3 of 5 leaves indexes 0 to 2 untouched.
            If m_IgnoredOnlyIPS IsNot Nothing Then
               If m_IgnoredOnlyIPS.Count > 0 Then              '   MUST Have IPS to Do Anything
                  Dim frmAdd As New frmIPAdditional
                  frmAdd.IgnoredIPS = m_IgnoredOnlyIPS.ToList()
                  frmAdd.ShowDialog(Me)
                  Try
                     Dim ClearedIPS As HashSet(Of String)
                     ClearedIPS = frmAdd.ClearedIPS
                     If ClearedIPS.Count > 0 Then
                        For i = m_IgnoredOnlyIPS.Count - 1 To 0 Step -1
                           IPAddr = m_IgnoredOnlyIPS.Item(i)
                           If ClearedIPS.Contains(IPAddr) Then
                              m_IgnoredOnlyIPS.RemoveAt(i)
                           End If
                        Next
                     End If
                  Catch ex As Exception
                     Trace.WriteLine(ex.ToString)
                  Finally
                     ' Runs even if reading ClearedIPS failed, so the button is hidden once the
                     ' list is empty.
                     Call SetIgnoredButton()
                  End Try
                  frmAdd.Dispose()
                  frmAdd = Nothing
               End If
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub

   '################################################################################
   '   Procedures for Lookup Button
   '################################################################################
   Private Sub cmdLookup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLookup.Click

      Dim ThisID As Integer
      Dim SelectedIPS As String
      Dim LookupRes As DialogResult
      Dim frmIPAvail As frmIPAvailable

      Try
         If Not m_AreAssigning And Not m_FormClosing Then
            If cboSubnet.SelectedItem IsNot Nothing Then
               ThisID = CType(cboSubnet.SelectedItem, VoipDataAccess.DataItems.dbSubnet).SubnetID
               ' Lookup needs a saved subnet ID; the manual entry has none.
               If ThisID <> 0 Then
                  frmIPAvail = New frmIPAvailable
                  frmIPAvail.SubnetID = ThisID
                  ' The start value round-trips through the dialog, so the next lookup on the same
                  ' subnet resumes where this one stopped.
                  frmIPAvail.InitStartValue = m_InitStartValue
                  LookupRes = frmIPAvail.ShowDialog(Me)
                  m_InitStartValue = frmIPAvail.InitStartValue
                  If LookupRes = Windows.Forms.DialogResult.OK Then
                     SelectedIPS = frmIPAvail.SelectedIP
                     ' The address box is replaced only by a non-blank selection from an OK
                     ' result.
                     If Not String.IsNullOrWhiteSpace(SelectedIPS) Then
                        txtAddress.Text = SelectedIPS
                     End If
                  End If
                  frmIPAvail.Dispose()
                  frmIPAvail = Nothing
               End If
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub

   '################################################################################
   '   Procedures for Stop Button
   '################################################################################
   Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click

      Dim Msg As String

      Try
         ' This only raises the flag. The worker sees it at the next device or candidate address,
         ' so a ping already waiting up to PingTimeout (5 s) finishes first, and the run then ends
         ' through AssignComplete as usual.
         m_StopPressed = True
         cmdStop.Enabled = False
         Msg = "Please wait while communications are halted..."
         Call UpdateMsgText(Msg, WAIT_COLOR)
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub

   '################################################################################
   '   ListView Checks
   '################################################################################
   Private Sub lv1_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles lv1.ColumnClick

      Try
         If Not m_AreAssigning And Not m_FormClosing Then
            ' The address column is sorted with different SortOnColumnClick arguments;
            ' FillDeviceList stores a BuildIPSeq value in that column's sub-item Tag.
            If e.Column = chAddr.Index Then
               Call m_ListSorter.SortOnColumnClick(lv1, e.Column, False, True)
            Else
               Call m_ListSorter.SortOnColumnClick(lv1, e.Column)
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub
   ''' <summary>
   ''' Runs before a check state changes, and setting NewValue is how the change is vetoed. While
   ''' busy or closing the current state is forced back, and in single-MAC mode a row can never be
   ''' unchecked.
   ''' </summary>
   Private Sub lv1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lv1.ItemCheck

      Try
         If m_AreAssigning Or m_FormClosing Then      '   Cannot Change List if Busy
            e.NewValue = e.CurrentValue
         ElseIf m_AssignByMac Then
            e.NewValue = CheckState.Checked     '   Always Checked Item in this Mode
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub

   '################################################################################
   '   Setup the Address Label Whenever a Device is Checked/Unchecked
   '################################################################################
   Private Sub lv1_ItemChecked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lv1.ItemChecked

      Try
         ' Bulk operations set m_IgnoreClicks and refresh the label once themselves, instead of
         ' once per row.
         If Not m_IgnoreClicks Then    '   Set when Entire List being Controlled
            Call RefreshAddressLabel()
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub

   '################################################################################
   '   Procedures for TextBoxes
   '################################################################################
   Private Sub txtAddrress_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAddress.GotFocus

      Try
         ' Clears the placeholder on entry, so the user types into an empty box; the comparison
         ' ignores case and surrounding spaces.
         If StrComp(Trim(txtAddress.Text), FIRST_AVAIL, CompareMethod.Text) = 0 Then
            txtAddress.Text = String.Empty
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub
   ''' <summary>
   ''' A blank box gets the placeholder back, except on the manual entry, which needs a real address
   ''' to compute its subnet and so stays blank.
   ''' </summary>
   Private Sub txtAddress_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAddress.LostFocus

      Try
         Dim s As String
         s = Trim(txtAddress.Text)
         If String.IsNullOrWhiteSpace(s) Then
            If cboSubnet.SelectedItem Is Nothing Then
               s = FIRST_AVAIL
            Else
               If CBool(CType(cboSubnet.SelectedItem, VoipDataAccess.DataItems.dbSubnet).SubnetID = 0) Then
                  s = String.Empty
               Else
                  s = FIRST_AVAIL
               End If
            End If
            txtAddress.Text = s
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub
   ''' <summary>
   ''' Shared by all four address boxes. A KeyAscii of 0 after Allow_IPDigits_Only marks the key as
   ''' rejected, and Handled keeps it out of the box; if an exception occurs, the key is dropped as
   ''' well.
   ''' </summary>
   Private Sub AddressField_KeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAddress.KeyPress, txtGateway.KeyPress, txtPreDNS.KeyPress, txtAltDNS.KeyPress

      Try
         Dim KeyAscii As Integer
         KeyAscii = AscW(e.KeyChar)
         Allow_IPDigits_Only(KeyAscii)
         If KeyAscii = 0 Then
            e.Handled = True
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         e.Handled = True
      End Try

   End Sub

   '################################################################################
   '   Procedures for Timer Flash
   '################################################################################
   Private Sub TimerFlash_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerFlash.Tick

      Try
         ' The timer is disabled while Interval changes and re-enabled in Finally, so the new
         ' interval starts fresh and the flashing continues even after an exception.
         TimerFlash.Enabled = False

         If lblMsg.Visible Then
            lblMsg.Visible = False
            TimerFlash.Interval = FlashOff
         Else
            lblMsg.Visible = True
            TimerFlash.Interval = FlashOn
         End If

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      Finally
         TimerFlash.Enabled = True
      End Try

   End Sub

   '################################################################################
   '   Thread Procedures
   '################################################################################


   '**************************************************************************************************
   '   Perform New Address Assignment
   '**************************************************************************************************
   Private Function AssignAddresses(ByVal SubnetRec As VoipDataAccess.DataItems.dbSubnet,
                                    ByVal DevItems As List(Of AssignIPItem),
                                    ByVal UsedIPS As HashSet(Of String),
                                    ByVal IgnoredIPS As HashSet(Of String),
                                    ByVal UsePing As Boolean,
                                    ByVal SpecificIP As String,
                                    ByRef CurrMode As AssignModes,
                                    ByRef NeedMoreIP As Boolean,
                                    ByRef PingChanged As Boolean) As Boolean

      ' Worker-thread body of a run. It returns True only if every device succeeded: a failed
      ' device does not stop the loop but makes the result False, while m_StopPressed ends the
      ' loop early. The ByRef values reach AssignComplete through EndInvoke: CurrMode is never
      ' changed, and NeedMoreIP and PingChanged are set here. Status text goes through
      ' UpdateItemText.
      Dim ReturnVal As Boolean
      Dim DevMac As String
      Dim CurrCfgText As String
      Dim DevType As Integer
      Dim NewLetter As String
      Dim AssignIP As String = ""
      Dim ValueIP As String = ""
      Dim NetMask As String = ""
      Dim Gateway As String = ""
      Dim Preferred As String = ""
      Dim Alternate As String = ""
      Dim lNum As UInt32
      ' Set True by any failure and by Stop, and never reset afterwards, so its negation becomes
      ' the return value.
      Dim DoneProcessing As Boolean
      Dim PingInUse As Boolean
      Dim DoneDev As Boolean
      Dim DevRec As AssignIPItem
      Dim DataItem As VIP102BTool.VoipComm.IPDataItem
      Dim lIPAddr As Net.IPAddress
      Dim UDPRtn As VIP102BTool.VoipComm.clsUDPComm = Nothing
      Dim EncrKeys As Dictionary(Of String, String) = Nothing
      Dim ActiveKeys As HashSet(Of String)
      Dim DevReset As Boolean
      Dim SerData As String
      Dim SingleDev As Boolean

      Try
         '   Initialize Loop Control Variable
         DoneProcessing = False
         ' The ByRef outputs start clear, whatever values BeginInvoke passed in.
         PingChanged = False
         NeedMoreIP = False
         ' m_ResetMacs is cleared again on the worker before SetDeviceResult begins adding to it.
         Call m_ResetMacs.Clear()
         ' The PC's address is read once and compared against every candidate.
         lIPAddr = clsNetInterface.GetLocalIPAddress()

         '################################################################################
         '   Verification Section   ----------------------------------------------
         '################################################################################
         If Not DoneProcessing Then       '  Verify List of Devices Has At Least 1
            ' A missing or empty device list ends the run at once, and the result is False.
            If DevItems Is Nothing Then
               DoneProcessing = True
            ElseIf DevItems.Count = 0 Then
               DoneProcessing = True
            ElseIf DevItems.Count = 1 Then
               ' SingleDev changes how a typed address is used: one device gets exactly that
               ' address, while several treat it as a start point.
               SingleDev = True
            End If
         End If
         If Not DoneProcessing Then       '  Verify That Subnet Info Has Been Provided When Needed
            ' DHCP needs no subnet; the other modes abort if none was passed.
            If SubnetRec Is Nothing Then
               If CurrMode = AssignModes.Synch Or
                  CurrMode = AssignModes.NewIP Then
                  DoneProcessing = True
               End If
            Else
               If CBool(CurrMode = AssignModes.NewIP) Then
                  ' Enumeration starts at the first range value, or at the typed address when one
                  ' was given.
                  If String.IsNullOrWhiteSpace(SpecificIP) Then
                     SubnetRec.BeginRangeEnum()
                  Else
                     lNum = Nortavio.Common.IPSupport.IPStringToUInt32(SpecificIP)
                     ' A typed address that converts to 0 aborts the whole run before any device
                     ' is touched.
                     If lNum = 0 Then
                        DoneProcessing = True
                     Else
                        SubnetRec.BeginRangeEnum(lNum)
                     End If
                  End If
               End If
            End If
         End If
         '################################################################################
         '   Loop for Devices   -------------------------------------------------
         '################################################################################
         If Not DoneProcessing Then
            '################################################################################
            '   Get Encryption Keys
            '################################################################################
            ActiveKeys = New HashSet(Of String)         '   Default to No Used Keys
            ' If the keys cannot be read, an empty key set is used and SerData stays empty for
            ' every device.
            If (dbAccess.EncryptComms_GetActiveKeys(EncrKeys) AndAlso
                EncrKeys IsNot Nothing AndAlso
                EncrKeys.Count > 0) Then
               ' The set is built from the dictionary values, so a key shared by several devices
               ' appears once.
               ActiveKeys = New HashSet(Of String)(EncrKeys.Values)      '   Allow Multiple Instances of Same Key for Different Devices
            End If
            '   Initialize Data
            DataItem = New VoipComm.IPDataItem
            ' UDPRtn is disposed in Finally on every path.
            UDPRtn = New VoipComm.clsUDPComm(ActiveKeys.ToList())
            '   Set Defaults for Subnet Strings
            If SubnetRec IsNot Nothing Then
               ' The subnet's settings are copied once and applied to each device below.
               NetMask = SubnetRec.NetMask
               Gateway = SubnetRec.Gateway
               Preferred = SubnetRec.DNS1
               Alternate = SubnetRec.DNS2
            End If
            For Each DevRec In DevItems
               '################################################################################
               '   Assignments     --------------------------------------------------------------
               '################################################################################
               If m_StopPressed Then
                  ' Stop is checked before each device; devices not yet reached keep their current
                  ' status text.
                  DoneProcessing = True
                  Exit For
               End If
               ' Per-device state is reset here, because the variables carry over from the
               ' previous device.
               DoneDev = False        '   Reset Device Level Loop Control Variables
               DevReset = False
               AssignIP = String.Empty
               DevMac = DevRec.MacNum
               DevType = DevRec.DevType
               CurrCfgText = DevRec.CurrentIP
               SerData = String.Empty
               ' DataItem is a single object reused for every device, so each field is set again
               ' before it is sent.
               DataItem.IPAddr = ""    '   Set Device Data From List Item
               DataItem.MacNum = DevMac
               DataItem.DevType = DevType
               DataItem.CurrentIP = CurrCfgText
               '################################################################################
               '   Set to DHCP
               '################################################################################
               Select Case CurrMode
                  Case AssignModes.DHCP
                     NewLetter = "Setting to DHCP..."
                  Case AssignModes.Synch
                     NewLetter = "Synchronizing network..."
                  Case Else
                     NewLetter = "Assigning IP address..."
               End Select
               ' The row shows the mode's working text until SetDeviceResult replaces it.
               Call UpdateItemText(DevRec.lvItem, NewLetter, WORK_COLOR)
               If CurrMode = AssignModes.DHCP Then
                  ' DHCP sends blank address, mask, gateway and DNS values with the DHCP flag on.
                  DataItem.DHCP = True
                  DataItem.IPAddr = ""
                  DataItem.NetMask = ""
                  DataItem.Gateway = ""
                  DataItem.DNS1 = ""
                  DataItem.DNS2 = ""
                  '################################################################################
                  '   Assign Network Settings
                  '################################################################################
               Else
                  DataItem.DHCP = False
                  DataItem.IPAddr = ""
                  DataItem.NetMask = NetMask
                  DataItem.Gateway = Gateway
                  ' Device types flagged IgnoresDNS are sent blank DNS values instead of the
                  ' subnet's.
                  If DEVINFO(DevType).IgnoresDNS Then
                     DataItem.DNS1 = ""
                     DataItem.DNS2 = ""
                  Else
                     DataItem.DNS1 = Preferred
                     DataItem.DNS2 = Alternate
                  End If
                  '################################################################################
                  '   Synchronize Network Settings
                  '################################################################################
                  If CurrMode = AssignModes.Synch Then
                     ' Synch re-sends the current address only if it lies on the selected subnet;
                     ' otherwise AssignIP stays empty and the device is marked failed.
                     If SubnetRec.AddressOnSubnet(CurrCfgText) Then
                        AssignIP = CurrCfgText
                     Else
                        DoneProcessing = True
                     End If
                  Else
                     '################################################################################
                     '   Find New IP Address for Device
                     '################################################################################
                     Do While Not DoneDev And Not NeedMoreIP And String.IsNullOrWhiteSpace(AssignIP)
                        ' Candidate loop: each pass takes one candidate and rejects it unless it
                        ' passes every check. It ends on a chosen address, on Stop, or when
                        ' addresses run out; once NeedMoreIP is set, later devices never enter the
                        ' loop and so get no address.
                        PingInUse = False
                        ValueIP = String.Empty
                        If m_StopPressed Then
                           DoneDev = True
                        Else
                           ' A single device with a typed address gets exactly that address in one
                           ' attempt. DoneDev is set up front, so if a check below rejects it, the
                           ' loop ends without trying other addresses.
                           If (SingleDev And Not String.IsNullOrWhiteSpace(SpecificIP)) Then
                              DoneDev = True       '   If Assigning Single Device with Address Specified Set as Allocate No Matter What.
                              ValueIP = SpecificIP
                           ElseIf SubnetRec.DoneRangeEnum Then
                              ' Ranges are used up; NeedMoreIP tells AssignComplete to suggest
                              ' freeing addresses on the subnet.
                              DoneDev = True
                              NeedMoreIP = True
                           Else
                              lNum = SubnetRec.GetNextRangeValue()
                              ' A 0 from GetNextRangeValue is treated the same as running out of
                              ' ranges.
                              If lNum = 0 Then
                                 DoneDev = True
                                 NeedMoreIP = True
                              Else
                                 ' The candidate becomes dotted text, so it can be compared with
                                 ' the string sets and the local address.
                                 ValueIP = Nortavio.Common.IPSupport.UInt32ToIPString(lNum)
                              End If
                           End If
                           '################################################################################
                           '   Validate IP Address
                           '################################################################################
                           If Not String.IsNullOrWhiteSpace(ValueIP) Then
                              '################################################################################
                              '   Ensure New Address is Not the Same as the Address of This PC
                              '################################################################################
                              If ValueIP = lIPAddr.ToString Then
                                 ValueIP = String.Empty   '   Avoid Potential Conflict with New Address Being Same as This PC Running Tool
                                 '################################################################################
                                 '   Check for IP Addresses in Use Exclusively
                                 '################################################################################
                              ElseIf (UsedIPS IsNot Nothing) AndAlso
                                     UsedIPS.Contains(ValueIP) Then
                                 ' Every used address is rejected here, ignored or not;
                                 ' ignored-only ones are also recorded so the user can free them
                                 ' with the Ignored button after the run.
                                 If (IgnoredIPS IsNot Nothing) AndAlso
                                    IgnoredIPS.Contains(ValueIP) Then    '   The Used Address May Only Be Ignored (Potentially NOT IN USE)
                                    m_IgnoredOnlyIPS.Add(ValueIP)        '   Use to Display Form if Desired to Free Address
                                 End If
                                 ' The single-device path only gets past this check because
                                 ' cmdAssign removed a confirmed ignored address from UsedIPS.
                                 ValueIP = String.Empty
                              End If
                           End If
                           If Not String.IsNullOrWhiteSpace(ValueIP) Then
                              ' Without ping, the first candidate that passes the set checks is
                              ' taken.
                              If Not UsePing Then    '   Ping Checking Not Requested
                                 DoneDev = True
                                 AssignIP = ValueIP
                              Else     '   Check if Address is Available
                                 NewLetter = "Pinging " & ValueIP & "..."
                                 Call UpdateItemText(DevRec.lvItem, NewLetter, WORK_COLOR)
                                 ' A False return means the ping result was inconclusive. It is
                                 ' handled like an in-use reply: PingChanged is set and the
                                 ' candidate is dropped, so only a conclusive no-reply makes an
                                 ' address usable.
                                 If Not PingAddrInUse(ValueIP, PingInUse) Then
                                    PingChanged = True
                                 Else
                                    If PingInUse Then
                                       PingChanged = True
                                    Else
                                       DoneDev = True
                                       AssignIP = ValueIP
                                       NewLetter = "Assigning IP address..."
                                       Call UpdateItemText(DevRec.lvItem, NewLetter, WORK_COLOR)
                                    End If
                                 End If
                                 ' Reached only on the single-device typed-address path: the one
                                 ' attempt was refused by ping, so NeedMoreIP and PingChanged
                                 ' together make AssignComplete add both notes to the failure
                                 ' message.
                                 If String.IsNullOrWhiteSpace(AssignIP) And PingChanged And DoneDev And SingleDev And Not String.IsNullOrWhiteSpace(SpecificIP) Then
                                    NeedMoreIP = True
                                 End If
                              End If
                           End If
                        End If
                     Loop
                  End If
                  ' AssignIP is empty here when no address was found or Stop was pressed.
                  DataItem.IPAddr = AssignIP
               End If

               '################################################################################
               '   Mark Failure if Cannot Assign
               '################################################################################
               If (CurrMode = AssignModes.DHCP And DEVINFO(DevType).IgnoresDHCP) Then
                  ' A DHCP device whose type ignores DHCP fails without any send.
                  DoneProcessing = True
               ElseIf (CurrMode <> AssignModes.DHCP And Not VoipDeviceInfo.DeviceSupport.IsDefinedAddress(DataItem.IPAddr)) Then
                  ' Outside DHCP mode, an address that fails IsDefinedAddress fails the device
                  ' without any send.
                  DoneProcessing = True
               Else
                  '################################################################################
                  '   Set Parameters and Check if Existing Encrytion Key
                  '################################################################################
                  If (EncrKeys IsNot Nothing) AndAlso
                     EncrKeys.ContainsKey(DevMac) Then
                     ' SerData holds the device's stored key, or stays empty when it has none;
                     ' both the settings send and the reset receive it.
                     SerData = EncrKeys.Item(DevMac)     '   Save to Local Variable for Telling if Device Needs Reset
                  End If
                  '################################################################################
                  '   Assign New Information
                  '################################################################################
                  If UDPRtn.SetDeviceIPData(DataItem, SerData) Then
                     ' The device counts as changed only when both the settings send and the reset
                     ' call succeed; a failed send leaves DevReset False.
                     DevReset = UDPRtn.ResetDevice(DevMac, DevType, CurrCfgText, SerData, False)
                  End If
                  If DevReset Then
                     VOL_STATES.SetDoneCancel(DevMac)
                  Else
                     ' A failed device makes the run's result False, but the loop goes on to the
                     ' next device.
                     DoneProcessing = True
                  End If
               End If
               '################################################################################
               '   Update List and Database
               '################################################################################
               SetDeviceResult(CurrMode, DataItem, DevReset, DevRec.lvItem)
            Next
         End If

         ' True only when no device failed and Stop was not pressed.
         ReturnVal = Not DoneProcessing

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         ReturnVal = False
      Finally
         Try
            '   Attempt in Case Object Creation Aborted
            If UDPRtn IsNot Nothing Then
               UDPRtn.Dispose()
               UDPRtn = Nothing
            End If
         Catch ex As Exception
            Trace.WriteLine(ex.ToString)
         End Try
      End Try

      Return ReturnVal

   End Function
   ''' <summary>
   ''' Completion callback of BeginInvoke, so it runs on a pool thread rather than the UI thread;
   ''' UpdateMsgText, WaitForItemsReset and SetEnvironmentStop each marshal themselves to the UI
   ''' thread.
   ''' </summary>
   Private Sub AssignComplete(ByVal ar As IAsyncResult)

      Dim ResultMsg As String
      Dim RetualVal As Boolean
      Dim mode As AssignModes
      Dim ChangeAddr As Boolean
      Dim SomeNotChanged As Boolean

      Try
         '   Wait for BeginInvoke to Complete
         Try
            ' EndInvoke returns the ByRef outputs in declaration order: mode gets CurrMode,
            ' ChangeAddr gets NeedMoreIP and SomeNotChanged gets PingChanged. If it throws, the
            ' result stays False and mode keeps its default of NewIP, so the new-address failure
            ' text is shown.
            RetualVal = m_AssignDeleg.EndInvoke(mode, ChangeAddr, SomeNotChanged, ar)
         Catch ex As Exception
            Trace.WriteLine(ex.ToString)
         End Try

         ' Runs whatever the outcome, because some devices may have changed even when the run as a
         ' whole failed.
         Call PerformFlagIPConflicts()
         Call frmMaine.DefInstance.RefreshDisplay(False, True, True, True)

         ' On success, one message for the mode is shown in the success colour.
         If RetualVal Then      '   If No Errors, Inform User
            Select Case mode
               Case AssignModes.DHCP
                  ResultMsg = "All selected devices have been set to use DHCP."
               Case AssignModes.Synch
                  ResultMsg = "Network settings have been synchronized on all selected devices."
               Case Else
                  ResultMsg = "IP Addresses have been assigned to all selected devices."
            End Select
            Call UpdateMsgText(ResultMsg, GOOD_COLOR)
         Else                    '   If Errors Occured, Inform User
            Select Case mode
               Case AssignModes.DHCP
                  ResultMsg = "All selected devices could not be set to use DHCP.  Some" +
                              " devices may not support being set to use DHCP with this" +
                              " method.  These devices should first be assigned a static" +
                              " IP address and may then be switched to DHCP once they are" +
                              " successfully scanned and loaded."
               Case AssignModes.Synch
                  ResultMsg = "Network settings could not be synchronized on all selected devices."
               Case Else
                  ResultMsg = "IP Addresses were not assigned to all selected devices."
                  ' For example, NeedMoreIP True with PingChanged True adds both paragraphs:
                  ' addresses ran short, and ping may be why.
                  If ChangeAddr Then
                     ResultMsg = ResultMsg & vbNewLine & vbNewLine & "Please ensure that the desired addresses are available on this subnet."
                     If SomeNotChanged Then
                        ResultMsg = ResultMsg & vbNewLine & vbNewLine & "Note:  Ping checking may have affected availability."
                     End If
                  End If
            End Select
            Call UpdateMsgText(ResultMsg, FAIL_COLOR)
         End If

         '   If Using Reset, Wait for Reset to Complete
         If m_ResetMacs IsNot Nothing AndAlso
            m_ResetMacs.Count > 0 Then
            ' A registry setting chooses between a modal dialog that waits on the reset MACs and a
            ' 30-second background count that only delays closing the form.
            If modRegSettings.GetBoolFromReg(REG_KEY_WAIT_FOR_RESET, REG_DEF_WAIT_FOR_RESET) Then
               Call WaitForItemsReset()
            Else
               Call StartTimedResetThread()
            End If
         End If

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      Finally
         ' Always runs, so the Continue button appears even after an exception.
         Call SetEnvironmentStop()
      End Try

   End Sub
   '   Remove Ignored IPS if Possibly Used by Assigned Devices
   Private Sub ClearIgnoredIPS()

      Try
         ' SetIgnoredButton in Finally hides the Ignored button once the list is empty.
         If m_IgnoredOnlyIPS IsNot Nothing Then
            Call m_IgnoredOnlyIPS.Clear()
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      Finally
         Call SetIgnoredButton()
      End Try

   End Sub

   '**************************************************************************************************
   '   Procedures for Form Setup
   '**************************************************************************************************
   Private Function FillDeviceList() As Boolean

      ' Rebuilds lv1 from the database for the current mode and subnet, and returns False if the
      ' box query failed. Check marks survive the rebuild because they are remembered by row Name,
      ' which is the MAC, and reapplied.
      Dim RetVal As Boolean
      Dim DevMac As String
      Dim DevName As String
      Dim CurrCfgText As String
      Dim DevType As Integer
      Dim DevInSubnet As Integer
      Dim AddDevice As Boolean
      Dim lvItem As ListViewItem
      Dim CurrMode As AssignModes
      Dim AllChecked As HashSet(Of String)
      Dim BoxRec As VoipDataAccess.DataItems.dbBox = Nothing
      Dim SubnetRec As VoipDataAccess.DataItems.dbSubnet
      Dim SubnetList As List(Of VoipDataAccess.DataItems.dbSubnet) = Nothing
      Dim BoxConds As VoipDataAccess.DataSupport.BoxConditions = Nothing
      Dim BoxRecords As List(Of VoipDataAccess.DataItems.dbBox) = Nothing

      Try
         RetVal = True
         DevInSubnet = 0
         ' BeginUpdate here is paired with EndUpdate in Finally, so the list repaints once.
         lv1.BeginUpdate()
         '   No Sort Option for Adding Items (Comes at End)
         lv1.ListViewItemSorter = Nothing
         BoxRecords = New List(Of VoipDataAccess.DataItems.dbBox)
         '   Load All Selected Items to Track Item Check
         AllChecked = New HashSet(Of String)
         ' Checked MACs are saved before Clear, so the new rows can restore them.
         For Each lvItem In lv1.Items
            If lvItem.Checked Then
               AllChecked.Add(lvItem.Name)
            End If
         Next
         lv1.Items.Clear()
         CurrMode = GetCurrentMode()
         ' DevInSubnet stays 0 for the manual entry or when nothing is selected, and then Synch
         ' lists no devices.
         If RetVal Then   '   Only Adding Devices in Subnet for Synchronize
            If cboSubnet.SelectedItem IsNot Nothing Then
               DevInSubnet = CType(cboSubnet.SelectedItem, VoipDataAccess.DataItems.dbSubnet).SubnetID
            End If
         End If
         If RetVal Then
            If m_AssignByMac Then
               ' Single-MAC mode loads only that box; if the lookup fails the list stays empty and
               ' the method returns False.
               If dbAccess.Boxes_GetItem(BoxRec, m_SingleMac) Then
                  BoxRecords.Add(BoxRec)
               Else
                  RetVal = False
               End If
            Else
               ' The query options are set as shown, and the numeric condition values are cast
               ' directly to their enum types.
               BoxConds = New VoipDataAccess.DataSupport.BoxConditions
               BoxConds.VerifiedOnly = True
               BoxConds.ExcludeSample = True
               BoxConds.DevCondition = CType(1, VoipDeviceInfo.DeviceEnums.DevConditionTypes)
               BoxConds.StateCondition = CType(1, VoipDeviceInfo.DeviceEnums.StateConditionTypes)
               If Not dbAccess.Boxes_GetAll(BoxRecords, BoxConds) Then
                  RetVal = False
               End If
            End If
         End If
         If RetVal Then
            If BoxRecords IsNot Nothing Then
               If BoxRecords.Count > 0 Then
                  For Each BoxRec In BoxRecords
                     '################################################################################
                     '   Don't Add Devices If Scan State Does Not Allow or is Fixed Settings
                     '################################################################################
                     If BoxRec.WasVerified Then
                        DevType = BoxRec.DevType
                        ' Devices with fixed network settings, or whose scan state does not allow
                        ' assignment, are never listed in any mode.
                        If Not DEVINFO(DevType).FixedNetwork Then
                           If VoipDeviceInfo.DeviceInfo.StateAllowsAssignIP(BoxRec.ScanState) Then
                              '################################################################################
                              '   Determine if Device Should Be Added to List
                              '################################################################################
                              AddDevice = False
                              DevMac = BoxRec.MacNum
                              CurrCfgText = BoxRec.IPAddr
                              Select Case CurrMode
                                 Case AssignModes.DHCP
                                    ' In DHCP mode, device types that ignore DHCP are left out, so
                                    ' they cannot be selected for it.
                                    If Not DEVINFO(DevType).IgnoresDHCP Then
                                       AddDevice = True
                                    End If
                                 Case AssignModes.Synch
                                    '################################################################################
                                    '   For Synch, Device Must Be on the Selected Subnet
                                    '################################################################################
                                    If DevInSubnet > 0 Then
                                       ' Devices with scan state 6 are left out of Synch; every
                                       ' other device is placed by looking up the subnet that
                                       ' contains its current address.
                                       If BoxRec.ScanState <> 6 Then
                                          ' SubnetList is passed ByRef on every iteration, and the
                                          ' same variable is reused for every device.
                                          SubnetRec = dbAccess.Subnets_FindForAddress(CurrCfgText, True, SubnetList)
                                          If SubnetRec IsNot Nothing Then
                                             '   Only Task Performed is to Put On List if Same Subnet
                                             If SubnetRec.SubnetID = DevInSubnet Then
                                                AddDevice = True
                                             End If
                                          End If
                                       End If
                                    End If
                                 Case Else
                                    ' NewIP lists every device that passed the general filters.
                                    AddDevice = True
                              End Select
                              '################################################################################
                              '   Add Device if Appropriate After Custom Validation
                              '################################################################################
                              If AddDevice Then
                                 ' Row text and Name are both the MAC. The sub-items follow in the
                                 ' order name, address, blank status, type, so the type string
                                 ' lands at index 4, which TypeCol reads in cmdAssign.
                                 lvItem = New ListViewItem(DevMac)
                                 lvItem.Name = DevMac
                                 lvItem.UseItemStyleForSubItems = False
                                 DevName = BoxRec.BoxName
                                 lvItem.SubItems.Add(DevName)
                                 lvItem.SubItems.Add(CurrCfgText)
                                 ' The BuildIPSeq value in Tag sits beside the address text for
                                 ' the address column's sort.
                                 lvItem.SubItems(chAddr.Index).Tag = VoipDeviceInfo.DeviceSupport.BuildIPSeq(CurrCfgText)
                                 lvItem.SubItems.Add("")
                                 lvItem.SubItems.Add(CStr(DevType))
                                 '   Mark All Checked in Special Mode
                                 If m_AssignByMac Then
                                    ' In single-MAC mode every row starts checked, and
                                    ' lv1_ItemCheck keeps it that way.
                                    lvItem.Checked = True
                                 Else
                                    lvItem.Checked = AllChecked.Contains(DevMac)
                                 End If
                                 lv1.Items.Add(lvItem)
                              End If
                           End If
                        End If
                     End If
                  Next
               End If
            End If
         End If
         '   Adjust Status Column Width to Fit Contents
         lv1.Columns(chStatus.Index).Width = -2
         '   Restore Current Sort Order
         Call m_ListSorter.SortListView(lv1)

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         RetVal = False
      Finally
         ' EndUpdate is in Finally, so the list repaints even after an exception.
         lv1.EndUpdate()
      End Try

      FillDeviceList = RetVal

   End Function
   Private Function FillMaskList() As Boolean

      Dim RetVal As Boolean
      Dim i As Integer
      Dim CurrMask As Nortavio.Common.NetMaskDef

      Try
         RetVal = True

         cboNetMask.BeginUpdate()
         cboNetMask.Items.Clear()
         ' Each entry carries the mask string as ItemVal, display text, and the CIDR prefix as
         ' ItemTag; cmdAssign reads back ItemTag and ItemVal for a manual subnet.
         Dim AllMasks As List(Of Nortavio.Common.NetMaskDef) = Nortavio.Common.IPSupport.GetAllNetMasks()
         For Each CurrMask In AllMasks
            i = cboNetMask.Items.Add(New clsItemForStrList(CurrMask.NetMask, CurrMask.ToString, CurrMask.CIDR))    '   Grows from OFFSET of 0 in Upward Direction
            If CurrMask.CIDR = 24 Then cboNetMask.SelectedIndex = i            '   Program Initializes to 255.255.255.0
         Next CurrMask

      Catch ex As Exception
         RetVal = False
         Trace.WriteLine(ex.ToString)
      Finally
         cboNetMask.EndUpdate()
      End Try

      FillMaskList = RetVal

   End Function
   Private Function FillModeList() As Boolean

      Dim RetVal As Boolean

      Try
         cboMode.Items.Clear()
         ' Each entry's value is the AssignModes member that GetCurrentMode casts back.
         cboMode.Items.Add(New clsItemForList(AssignModes.NewIP, "Assign New Addresses"))
         cboMode.Items.Add(New clsItemForList(AssignModes.DHCP, "Set Devices to DHCP"))
         cboMode.Items.Add(New clsItemForList(AssignModes.Synch, "Synchronize Settings"))
         ' Index 0 holds NewIP, so the form opens in new-address mode.
         cboMode.SelectedIndex = 0
         RetVal = True
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         RetVal = False
      End Try

      Return RetVal

   End Function
   ''' <summary>
   ''' Reloads saved subnets in the registry-chosen order, plus the manual entry in NewIP mode, then
   ''' picks a selection: an entry whose ID equals SubnetToSelect wins, otherwise the previously
   ''' selected ID, otherwise index 0. SubnetChanged reports whether the selected ID differs from
   ''' the one before the reload.
   ''' </summary>
   Private Function FillSubnetList(ByVal CurrMode As AssignModes,
                                   ByVal SubnetToSelect As Integer,
                                   ByRef SubnetChanged As Boolean) As Boolean

      Dim RetVal As Boolean
      Dim SubnetRec As VoipDataAccess.DataItems.dbSubnet
      Dim SubnetList As List(Of VoipDataAccess.DataItems.dbSubnet) = Nothing
      Dim index, CurrentSubnetID, PreviousSubnetID, CurrentIndex As Integer
      Dim SortType As VoipDeviceInfo.DeviceEnums.SubnetSortTypes

      Try
         RetVal = True
         SubnetChanged = False

         ' -1 marks "nothing selected" for the before and after comparison.
         CurrentSubnetID = -1
         PreviousSubnetID = -1
         CurrentIndex = -1
         If cboSubnet.SelectedItem IsNot Nothing Then
            CurrentSubnetID = CType(cboSubnet.SelectedItem, VoipDataAccess.DataItems.dbSubnet).SubnetID
         End If

         cboSubnet.BeginUpdate()
         cboSubnet.Items.Clear()
         ' The registry string is converted with Val, so an unreadable value becomes 0 before it
         ' is cast to the sort type.
         SortType = CType(Val(modRegSettings.GetStringFromReg(REG_KEY_SUBNET_SORT, CStr(REG_DEF_SUBNET_SORT))), VoipDeviceInfo.DeviceEnums.SubnetSortTypes)
         If Not dbAccess.Subnets_GetAll(SubnetList, True, SortType) Then
            RetVal = False
         Else
            If SubnetList.Count > 0 Then
               For Each SubnetRec In SubnetList
                  index = cboSubnet.Items.Add(SubnetRec)   '   Grows from OFFSET of 0 in Upward Direction
                  ' For example, with an old selection of ID 3 and SubnetToSelect 7: if ID 3 is
                  ' met first, CurrentIndex points to it, and ID 7 then overwrites it.
                  If SubnetRec.SubnetID = SubnetToSelect Then
                     CurrentIndex = index
                  ElseIf CurrentIndex < 0 Then
                     If SubnetRec.SubnetID = CurrentSubnetID Then
                        CurrentIndex = index
                     End If
                  End If
               Next SubnetRec
            End If
         End If

         '   Only Add Manual Subnet Option When Assigning New Addresses
         If CurrMode = AssignModes.NewIP Then
            ' The manual entry is always added last and carries only an ID and a description;
            ' cmdAssign fills in its settings from the form fields.
            SubnetRec = New VoipDataAccess.DataItems.dbSubnet
            SubnetRec.SubnetID = MANUAL_SUBNET
            SubnetRec.Description = "--- Manual Subnet Entry ---"
            index = cboSubnet.Items.Add(SubnetRec)
            If SubnetRec.SubnetID = SubnetToSelect Then
               CurrentIndex = index
            ElseIf CurrentIndex < 0 Then
               If SubnetRec.SubnetID = CurrentSubnetID Then
                  CurrentIndex = index
               End If
            End If
         End If

         '   Try to Reselect Original Subnet if it Hasn't Been Deleted
         If cboSubnet.Items.Count > 0 Then
            If CurrentIndex >= 0 And CurrentIndex < cboSubnet.Items.Count Then
               cboSubnet.SelectedIndex = CurrentIndex
            Else
               cboSubnet.SelectedIndex = 0
            End If
         End If
         '   Set PreviousID After Loading All Items for Comparison
         If cboSubnet.SelectedItem IsNot Nothing Then
            ' PreviousSubnetID receives the selection after the reload, and it is compared with
            ' CurrentSubnetID from before the reload.
            PreviousSubnetID = CType(cboSubnet.SelectedItem, VoipDataAccess.DataItems.dbSubnet).SubnetID
         End If
         If CurrentSubnetID <> PreviousSubnetID Then
            SubnetChanged = True
         End If

      Catch ex As Exception
         RetVal = False
         ' After an exception the subnet is reported as changed, so callers refresh the subnet
         ' fields and the devices that depend on it.
         SubnetChanged = True
         Trace.WriteLine(ex.ToString)
      Finally
         cboSubnet.EndUpdate()
      End Try

      Return RetVal

   End Function
   Private Function GetCurrentMode() As AssignModes

      Dim RetVal As AssignModes

      ' With nothing selected the mode is taken as NewIP.
      RetVal = AssignModes.NewIP
      If cboMode.SelectedItem IsNot Nothing Then
         RetVal = CType(CType(cboMode.SelectedItem, clsItemForList).ItemVal, AssignModes)
      End If

      Return RetVal

   End Function
   ''' <summary>
   ''' Returns True when the ping gave a usable answer, and sets AddrInUse when something replied.
   ''' Success or a protocol or port unreachable status means a host is there; a timeout or a
   ''' routing or host unreachable status means nothing answered. Any other status, an undefined
   ''' address or an exception returns False with AddrInUse False.
   ''' </summary>
   Private Function PingAddrInUse(ByVal IPAddr As String,
                                  ByRef AddrInUse As Boolean) As Boolean

      Dim RetVal As Boolean
      Dim sSendString As String
      Dim SendArr() As Byte
      Dim PingRet As Net.NetworkInformation.PingReply
      Dim myPing As Net.NetworkInformation.Ping = Nothing

      Try
         Dim PingOK As Boolean = False
         AddrInUse = False
         If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(IPAddr) Then
            ' The payload is the ASCII bytes of WhoAmITitle.
            sSendString = WhoAmITitle
            SendArr = System.Text.Encoding.ASCII.GetBytes(sSendString)
            myPing = New System.Net.NetworkInformation.Ping()
            ' Send blocks the worker for up to PingTimeout (5000 ms), so every free candidate
            ' costs about 5 s; ten devices with ping on can spend close to 50 s waiting.
            PingRet = myPing.Send(IPAddr, PingTimeout, SendArr)
            Select Case PingRet.Status
               Case Net.NetworkInformation.IPStatus.Success,
                    Net.NetworkInformation.IPStatus.DestinationProtocolUnreachable,
                    Net.NetworkInformation.IPStatus.DestinationPortUnreachable
                  AddrInUse = True
                  PingOK = True
               Case Net.NetworkInformation.IPStatus.TimedOut,
                    Net.NetworkInformation.IPStatus.BadRoute,
                    Net.NetworkInformation.IPStatus.DestinationHostUnreachable,
                    Net.NetworkInformation.IPStatus.DestinationNetworkUnreachable,
                    Net.NetworkInformation.IPStatus.DestinationUnreachable
                  AddrInUse = False
                  PingOK = True
               Case Else
                  AddrInUse = False
                  PingOK = False
            End Select
         End If

         RetVal = PingOK

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         RetVal = False
      Finally
         ' The Ping instance is disposed on every path, including exceptions.
         If myPing IsNot Nothing Then
            myPing.Dispose()
         End If
      End Try

      Return RetVal

   End Function
   Private Sub RefreshAddressLabel()

      Try
         ' With two or more checked rows, the typed address is a start point for enumeration; with
         ' one, it is the exact address to give.
         If lv1.CheckedItems.Count > 1 Then
            lblAddress.Text = "Start Address:"
         Else
            lblAddress.Text = "IP Address:"
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub
   ''' <summary>
   ''' Shows the selected subnet's settings. A saved subnet shows its stored values read-only, while
   ''' the manual entry makes the fields editable and leaves the address box blank. Returns False if
   ''' the stored mask is not in cboNetMask.
   ''' </summary>
   Private Function RefreshSubnetInfo() As Boolean

      Dim RetVal As Boolean
      Dim Gateway As String
      Dim DNS1 As String
      Dim DNS2 As String
      Dim SelectSuccess As Boolean
      Dim SetAsManual As Boolean
      Dim SubnetRec As VoipDataAccess.DataItems.dbSubnet = Nothing

      Try
         RetVal = True
         ' A new subnet invalidates the lookup's remembered start point.
         m_InitStartValue = 0
         Gateway = ""
         DNS1 = ""
         DNS2 = ""
         SetAsManual = False
         If cboSubnet.SelectedItem IsNot Nothing Then
            SubnetRec = CType(cboSubnet.SelectedItem, VoipDataAccess.DataItems.dbSubnet)
            If CBool(SubnetRec.SubnetID = 0) Then
               SetAsManual = True
            Else
               ' A saved mask missing from cboNetMask clears the selection and makes the result
               ' False; cmdAssign still validates the saved subnet's own NetMask rather than the
               ' combo.
               SelectSuccess = SelectStrComboByValue(cboNetMask, SubnetRec.NetMask)
               If Not SelectSuccess Then
                  RetVal = False
                  cboNetMask.SelectedIndex = -1
               End If
               ' Values that fail IsDefinedAddress are shown as blank.
               If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(SubnetRec.Gateway) Then
                  Gateway = SubnetRec.Gateway
               End If
               If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(SubnetRec.DNS1) Then
                  DNS1 = SubnetRec.DNS1
               End If
               If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(SubnetRec.DNS2) Then
                  DNS2 = SubnetRec.DNS2
               End If
            End If
         End If
         ' The manual entry starts blank because its address defines the subnet; saved subnets
         ' show the placeholder.
         txtAddress.Text = If(SetAsManual, String.Empty, FIRST_AVAIL)
         txtGateway.Text = Gateway
         txtPreDNS.Text = DNS1
         txtAltDNS.Text = DNS2
         ' Saved subnets allow Lookup and Edit and lock the settings fields; the manual entry
         ' reverses both.
         cmdLookup.Enabled = Not SetAsManual
         cmdEdit.Enabled = Not SetAsManual
         cboNetMask.Enabled = SetAsManual
         txtGateway.Enabled = SetAsManual
         txtPreDNS.Enabled = SetAsManual
         txtAltDNS.Enabled = SetAsManual
      Catch ex As Exception
         RetVal = False
         Trace.WriteLine(ex.ToString)
      End Try

      Return RetVal

   End Function
   ''' <summary>
   ''' Lists every eligible device; FillDeviceList reads these fields, so the change takes effect on
   ''' the next list fill, which Load performs first.
   ''' </summary>
   Public Function SetAssignByAll() As Boolean

      Dim RetCode As Boolean

      Try
         m_AssignByAll = True
         m_AssignByMac = False
         m_SingleMac = ""
         RetCode = True
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         RetCode = False
      End Try

      Return RetCode

   End Function
   ''' <summary>
   ''' Limits the list to one MAC, always checked, with All and None disabled; it takes effect on
   ''' the next FillDeviceList, which Load runs.
   ''' </summary>
   Public Function SetAssignByMac(ByVal MacNum As String) As Boolean

      Dim RetCode As Boolean

      Try
         m_AssignByAll = False
         m_AssignByMac = True
         m_SingleMac = MacNum
         RetCode = True
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         RetCode = False
      End Try

      Return RetCode

   End Function
   ''' <summary>
   ''' Called on the worker for each device. On success it records the MAC in m_ResetMacs and
   ''' ChangedMacs and updates the device's box record inside a transaction; then it writes the
   ''' row's status text. The return value reports whether the database update went through.
   ''' </summary>
   Private Function SetDeviceResult(ByVal CurrMode As AssignModes,
                                    ByVal myDataItem As VIP102BTool.VoipComm.IPDataItem,
                                    ByVal DeviceResult As Boolean,
                                    ByVal lvItem As ListViewItem) As Boolean

      Dim ReturnVal As Boolean
      Dim ErrorDesc As String = ""
      Dim DevMac As String
      Dim DevDHCP As Boolean
      Dim DevIP As String
      Dim ResultText As String
      Dim ItemColor As System.Drawing.Color
      Dim BoxTrans As Boolean

      Try
         BoxTrans = True

         DevMac = myDataItem.MacNum
         DevDHCP = myDataItem.DHCP
         DevIP = myDataItem.IPAddr

         If DeviceResult Then
            If m_ResetMacs IsNot Nothing Then
               m_ResetMacs.Add(DevMac)
            End If
            '   When Changed, Add MacNum to List
            If Me.ChangedMacs IsNot Nothing Then
               Me.ChangedMacs.Add(DevMac)
            End If
            Try
               ' BoxTrans becomes False if beginning, updating or committing the transaction
               ' fails.
               If dbAccess.Transaction_Begin(ErrorDesc) Then
                  If Not dbAccess.Boxes_RefreshAfterIPAssign(DevMac, DevDHCP, DevIP) Then
                     BoxTrans = False
                  End If
               Else
                  BoxTrans = False
               End If
            Catch ex As Exception
               Trace.WriteLine(ex.ToString)
            Finally
               '   Complete Transaction
               If Not dbAccess.Transaction_Commit(ErrorDesc) Then
                  BoxTrans = False
               End If
            End Try
         End If

         ' NewIP shows the new address on success. On failure, the text tells a device that had an
         ' address chosen (Assignment or Synchronization Failed) apart from one with none usable
         ' (Address Unavailable or Invalid Settings), judged by IsDefinedAddress on the address
         ' sent.
         If DeviceResult Then
            ItemColor = GOOD_COLOR
            Select Case CurrMode
               Case AssignModes.DHCP
                  ResultText = "DHCP Enabled"
               Case AssignModes.Synch
                  ResultText = "Synchronization Complete"
               Case Else
                  ResultText = DevIP
            End Select
         Else
            ItemColor = FAIL_COLOR
            Select Case CurrMode
               Case AssignModes.DHCP
                  ResultText = "DHCP Failed"
               Case AssignModes.Synch
                  If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(DevIP) Then
                     ResultText = "Synchronization Failed"
                  Else
                     ResultText = "Invalid Settings"
                  End If
               Case Else
                  If VoipDeviceInfo.DeviceSupport.IsDefinedAddress(DevIP) Then
                     ResultText = "Assignment Failed"
                  Else
                     ResultText = "Address Unavailable"
                  End If
            End Select
         End If

         ' Marshalled through BeginInvoke, because this runs on the worker.
         Call UpdateItemText(lvItem, ResultText, ItemColor)

         ReturnVal = BoxTrans

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         ReturnVal = False
      End Try

      Return ReturnVal

   End Function
   ''' <summary>
   ''' Idle layout: the subnet group is shown, Assign is available, and Stop and Continue are
   ''' hidden. m_AreAssigning is cleared in Finally, so input unlocks even if a control update
   ''' throws.
   ''' </summary>
   Private Sub SetEnvironmentNormal()

      Try
         TimerFlash.Enabled = False
         m_StopPressed = False
         cmdClose.Enabled = True
         ' Shows the Ignored button when the last run collected ignored-only addresses.
         SetIgnoredButton()
         ' Single-MAC mode keeps All and None disabled, because its one row must stay checked.
         If m_AssignByMac Then
            cmdAll.Enabled = False
            cmdNone.Enabled = False
         Else
            cmdAll.Enabled = True
            cmdNone.Enabled = True
         End If
         cmdAssign.Visible = True
         cmdAssign.Enabled = True
         cmdStop.Visible = False
         cmdStop.Enabled = False
         cmdContinue.Visible = False
         cmdContinue.Enabled = False
         PanelMsg.Visible = False
         gbSubnet.Visible = True
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      Finally
         m_AreAssigning = False
      End Try

   End Sub
   ''' <summary>
   ''' Called on the UI thread just before the worker starts. It sets m_AreAssigning and
   ''' m_TriedAssign, swaps Assign for Stop, and hides the subnet group behind the flashing message
   ''' panel.
   ''' </summary>
   Private Sub SetEnvironmentStart(ByVal CurrMode As AssignModes)

      Dim Msg As String = ""

      Try
         m_AreAssigning = True
         Me.m_TriedAssign = True
         m_StopPressed = False
         cmdClose.Enabled = False
         cmdAll.Enabled = False
         cmdNone.Enabled = False
         cmdAssign.Visible = False
         cmdAssign.Enabled = False
         cmdStop.Visible = True
         cmdStop.Enabled = True
         cmdContinue.Visible = False
         cmdContinue.Enabled = False
         Select Case CurrMode
            Case AssignModes.DHCP
               Msg = "Setting selected devices to use DHCP.  Please wait..."
            Case AssignModes.Synch
               Msg = "Synchronizing network settings on selected devices.  Please wait..."
            Case Else
               Msg = "Assigning IP addresses to selected devices.  Please wait..."
         End Select
         Call UpdateMsgText(Msg, WORK_COLOR)
         ' Clearing the selection keeps the per-row status colours from being covered by selection
         ' highlighting.
         lv1.SelectedItems.Clear()
         gbSubnet.Visible = False
         PanelMsg.Visible = True
         lblMsg.Visible = True
         TimerFlash.Interval = FlashOn
         TimerFlash.Enabled = True
         ' DoEvents lets the new layout paint before the worker begins.
         Application.DoEvents()
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub
   ''' <summary>
   ''' End-of-run layout: Continue replaces Stop, and the message stays visible without flashing.
   ''' Invoke blocks the calling thread until the UI thread has applied it.
   ''' </summary>
   Private Sub SetEnvironmentStop()

      Try
         If Me.InvokeRequired Then
            Me.Invoke(New SetEnvStopDelegate(AddressOf SetEnvironmentStop))
         Else
            m_AreAssigning = False
            TimerFlash.Enabled = False
            lblMsg.Visible = True
            cmdAssign.Visible = False
            cmdAssign.Enabled = False
            cmdStop.Visible = False
            cmdStop.Enabled = False
            ' Continue must be pressed to get back to the idle layout and reload the devices.
            cmdContinue.Visible = True
            cmdContinue.Enabled = True
            cmdClose.Enabled = True
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub
   ''' <summary>
   ''' Used only by Closing while it waits on the reset thread. It disables every button, including
   ''' Close, Edit and New, and flashes the wait message.
   ''' </summary>
   Private Sub SetEnvironmentWaitForTimedReset()

      Dim Msg As String

      Try
         m_WaitingForReset = True
         cmdClose.Enabled = False
         cmdAll.Enabled = False
         cmdNone.Enabled = False
         cmdAssign.Enabled = False
         cmdStop.Enabled = False
         cmdContinue.Enabled = False
         cmdEdit.Enabled = False
         cmdNew.Enabled = False
         ' Clearing the ignored addresses also hides the Ignored button, so it cannot be used
         ' during the wait.
         Call ClearIgnoredIPS()
         Msg = "Please wait while modified devices complete their Reset sequence."
         Call UpdateMsgText(Msg, WAIT_COLOR)
         gbSubnet.Visible = False
         PanelMsg.Visible = True
         lblMsg.Visible = True
         TimerFlash.Interval = FlashOn
         TimerFlash.Enabled = True
         Application.DoEvents()
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub
   ''' <summary>
   ''' Shows the Ignored button only when ignored-only addresses were collected, narrowing cboSubnet
   ''' to txtAddress's width to make room for it; otherwise the combo matches cboMode's width.
   ''' </summary>
   Private Sub SetIgnoredButton()

      Dim HaveAdditional As Boolean

      Try
         If Me.InvokeRequired Then         '   Used in Thread
            Me.Invoke(New SetIgnoredButtonDelegate(AddressOf SetIgnoredButton))
         Else
            HaveAdditional = False
            If m_IgnoredOnlyIPS IsNot Nothing Then
               If m_IgnoredOnlyIPS.Count > 0 Then
                  HaveAdditional = True
               End If
            End If
            If HaveAdditional Then
               cmdIgnored.Visible = True
               cboSubnet.Width = txtAddress.Width
            Else
               cmdIgnored.Visible = False
               cboSubnet.Width = cboMode.Width
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub
   Private Sub SetupButtonImages()

      Try
         ' The scaler's choice follows the factor that ScaleControl recorded, so the icons are
         ' chosen again after every rescale.
         If m_Scaler.UseLargeImages Then
            cmdIgnored.Image = My.Resources.WarningLarge
            cmdLookup.Image = My.Resources.NoteLarge
         Else
            cmdIgnored.Image = My.Resources.WarningSmall
            cmdLookup.Image = My.Resources.NoteSmall
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub
   ''' <summary>
   ''' Shorthand that passes no subnet change and -1 as SubnetToSelect, so FillSubnetList keeps the
   ''' prior selection by ID.
   ''' </summary>
   Private Function SetupFormControls(ByVal DoFillSubnets As Boolean,
                                      ByVal DoRefreshSubnets As Boolean,
                                      ByVal DoFillDevices As Boolean) As Boolean
      Dim RetVal As Boolean
      Try
         RetVal = SetupFormControls(DoFillSubnets, DoRefreshSubnets, DoFillDevices, False, -1)
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
      Return RetVal
   End Function
   ''' <summary>
   ''' Shorthand that passes -1 as SubnetToSelect, keeping the prior selection while passing the
   ''' caller's SubnetChanged.
   ''' </summary>
   Private Function SetupFormControls(ByVal DoFillSubnets As Boolean,
                                      ByVal DoRefreshSubnets As Boolean,
                                      ByVal DoFillDevices As Boolean,
                                      ByVal SubnetChanged As Boolean) As Boolean
      Dim RetVal As Boolean
      Try
         RetVal = SetupFormControls(DoFillSubnets, DoRefreshSubnets, DoFillDevices, SubnetChanged, -1)
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try
      Return RetVal
   End Function
   ''' <summary>
   ''' Central refresh: it can reload subnets, refresh the subnet fields and reload devices, in that
   ''' order, because FillDeviceList reads the selected subnet in Synch mode. Returns False if any
   ''' step failed.
   ''' </summary>
   Private Function SetupFormControls(ByVal DoFillSubnets As Boolean,
                                      ByVal DoRefreshSubnets As Boolean,
                                      ByVal DoFillDevices As Boolean,
                                      ByVal SubnetChanged As Boolean,
                                      ByVal SubnetToSelect As Integer) As Boolean

      Dim RetVal As Boolean
      Dim PrevClicksIgnored As Boolean
      Dim ListChanged As Boolean
      Dim CurrMode As AssignModes

      Try
         RetVal = True

         Me.Cursor = Cursors.WaitCursor
         ' The prior value is restored in Finally, so a call made inside an already suppressed
         ' sequence such as Load leaves suppression on.
         PrevClicksIgnored = m_IgnoreClicks
         m_IgnoreClicks = True
         CurrMode = GetCurrentMode()
         If DoFillSubnets Then
            If Not FillSubnetList(CurrMode, SubnetToSelect, ListChanged) Then
               RetVal = False
            End If
            ' A reload that moved the selection counts as a subnet change, so the fields and the
            ' Synch device list follow it.
            If ListChanged Then
               SubnetChanged = True
            End If
         End If
         '   Only Refresh Subnet Info Before Calling FillDeviceList (Immediately Below)
         If DoRefreshSubnets Or SubnetChanged Then
            If Not RefreshSubnetInfo() Then
               RetVal = False
            End If
         End If
         '   If Changing Subnet Reapply Devices as Only Show Devices on Current Subnet for Synchronize Subnet Mode
         If Not DoFillDevices Then
            ' Synch lists only devices on the selected subnet, so a changed subnet forces a device
            ' reload in that mode.
            If SubnetChanged Then
               If CurrMode = AssignModes.Synch Then
                  DoFillDevices = True
               End If
            End If
         End If
         If DoFillDevices Then
            If Not FillDeviceList() Then
               RetVal = False
            End If
         End If

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         RetVal = False
      Finally
         ' The label is refreshed once here, because the check events it would normally follow
         ' were suppressed.
         Call Me.RefreshAddressLabel()
         m_IgnoreClicks = PrevClicksIgnored
         Me.Cursor = Cursors.Default
      End Try

      Return RetVal

   End Function
   ''' <summary>
   ''' Restarts the 30-second count. A thread that is still counting simply continues from 0;
   ''' otherwise a new background thread is started.
   ''' </summary>
   Private Sub StartTimedResetThread()

      Try
         '   Initialize Tracking Variable before Starting Thread
         SyncLock m_ResetLock
            ' The count is reset under the lock, because a running thread may be incrementing it.
            m_ResetCount = 0
         End SyncLock
         '   Start Thread as Background
         If m_ResetThread Is Nothing Then
            m_ResetThread = New System.Threading.Thread(AddressOf WaitForTimedReset)
            ' As a background thread it does not keep the process alive at exit.
            m_ResetThread.IsBackground = True
            m_ResetThread.Start()
         ElseIf Not m_ResetThread.IsAlive Then
            m_ResetThread = Nothing
            m_ResetThread = New System.Threading.Thread(AddressOf WaitForTimedReset)
            m_ResetThread.IsBackground = True
            m_ResetThread.Start()
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub

   '**************************************************************************************************
   '   Procedures for Label Text
   '**************************************************************************************************
   Private Sub UpdateItemText(ByVal lvItem As ListViewItem,
                              ByVal ItemText As String,
                              ByVal ItemColor As Drawing.Color)

      Try
         If lvItem IsNot Nothing Then
            ' BeginInvoke posts the update without making the worker wait, and posted updates are
            ' applied in order.
            If lv1.InvokeRequired Then
               lv1.BeginInvoke(New UpdateItemTextDelegate(AddressOf UpdateItemText), New Object() {lvItem, ItemText, ItemColor})
            Else
               ' Only the status cell is written; every row has UseItemStyleForSubItems False, so
               ' the colour applies to this cell alone.
               lvItem.SubItems(chStatus.Index).Text = ItemText
               lvItem.SubItems(chStatus.Index).ForeColor = ItemColor
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub
   Private Sub UpdateMsgText(ByVal MsgText As String,
                             ByVal MsgColor As Drawing.Color)

      Try
         ' Called from the UI thread, the worker and the completion callback; off the UI thread
         ' the update is posted without waiting.
         If lblMsg.InvokeRequired Then
            lblMsg.BeginInvoke(New UpdateMsgTextDelegate(AddressOf UpdateMsgText), New Object() {MsgText, MsgColor})
         Else
            lblMsg.ForeColor = MsgColor
            lblMsg.Text = MsgText
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub
   '   Wait for Reset Sequence to Complete Before Enabling End of Form
   Private Sub WaitForItemsReset()

      Try
         ' Invoke makes the calling pool thread wait until the modal frmResetWait closes, so
         ' AssignComplete's SetEnvironmentStop runs only after the wait.
         If Me.InvokeRequired Then         '   Used in Thread
            Me.Invoke(New WaitForItemsResetDelegate(AddressOf WaitForItemsReset))
         ElseIf m_ResetMacs IsNot Nothing AndAlso
                m_ResetMacs.Count > 0 Then
            Dim frmWait As frmResetWait
            frmWait = New frmResetWait
            ' The dialog receives the set itself, not a copy.
            frmWait.WaitMacs = m_ResetMacs
            frmWait.ShowDialog(Me)
            frmWait.Dispose()
            frmWait = Nothing
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub
   Private Sub WaitForTimedReset()

      Dim ThreadStop As Boolean
      Dim MaxTime As Integer
      Dim CurrTime As Integer

      Try
         '   Count Up to 30 Seconds (Half Second Steps), Then Stop Once the Form is Closing
         ThreadStop = False
         ' 60 ticks of 500 ms give 30 s.
         MaxTime = 60
         While Not ThreadStop
            Threading.Thread.Sleep(500)
            SyncLock m_ResetLock
               ' A negative count is set to 0 and that tick is not counted.
               If m_ResetCount < 0 Then
                  m_ResetCount = 0                 '   Ensure Positive Value
               Else
                  If m_ResetCount < MaxTime Then
                     m_ResetCount = m_ResetCount + 1
                  End If
                  CurrTime = m_ResetCount          '   Cache Value While Locked
                  ' The thread ends only when the count is full and closing has begun; until then
                  ' it keeps ticking at the cap.
                  If CurrTime >= MaxTime And m_FormClosing Then
                     ThreadStop = True
                  End If
               End If

            End SyncLock
         End While

      Catch ex As Threading.ThreadInterruptedException
      Catch ex As Threading.ThreadAbortException
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

   End Sub

   ''' <summary>
   ''' Readable and replaceable from outside the form. Load always assigns a fresh empty set, so any
   ''' set assigned before Load is replaced.
   ''' </summary>
   Public Property ChangedMacs As HashSet(Of String)
      Set(value As HashSet(Of String))
         _ChangedMacs = value
      End Set
      Get
         Return _ChangedMacs
      End Get
   End Property


End Class
