' Edits the supervision settings of one device, chosen by MacNum: a mode (IP address or dial
' code), an enable flag, syslog options and messages, a fail threshold, and a checked list of
' supervised items. Loading reads the device record and features to decide which modes are
' offered. It fills both lists from database records plus the global extras, then applies the
' saved settings and checks. Control events mark pending changes through SetChangedState, and
' m_IgnoreClicks silences them while code fills controls. Apply writes everything in one
' transaction; Cancel reloads the saved settings.
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Friend Class frmDevSuper
  Inherits Form

#Region "Constants"
  ''' <summary>
  ''' Sentinel cast into DevSuperModes to mean no mode is chosen; SaveData refuses to save while the
  ''' mode is negative, and GetCurrentList and GetItemTextIndex return Nothing and -1 for it.
  ''' </summary>
  Private Const NO_MODE As Integer = -1
  ''' <summary>
  ''' Values stored in ListViewItem.Tag: KNOWN_TAG for rows built from database records, UNKNOWN_TAG
  ''' for rows typed in by the user or saved items with no matching record; only unknown rows can be
  ''' removed through the context menu.
  ''' </summary>
  Private Const KNOWN_TAG As Integer = 0
  Private Const UNKNOWN_TAG As Integer = 1
#End Region

#Region "Private Data"

  ''' <summary>
  ''' Key for every database call on this form; FillAddressList also uses it to leave the device's
  ''' own address out of the list.
  ''' </summary>
  Private m_MacNum As String
  ''' <summary>
  ''' Device type, version and feature set are read from the box record by LoadData(True), which
  ''' resets them first; the type indexes DEVINFO.
  ''' </summary>
  Private m_DevType As Integer
  Private m_VersObj As Version
  ''' <summary>
  ''' Supervision feature set of the device; InitDefaults receives it whenever FillProps or SaveData
  ''' builds default settings.
  ''' </summary>
  Private m_FeatSet As FeatureSet

  ''' <summary>
  ''' Mode in effect; set by the mode combo and by FillProps, and it decides which list
  ''' GetCurrentList and GetItemTextIndex report.
  ''' </summary>
  Private m_CurrMode As DevSuperModes = CType(NO_MODE, DevSuperModes)
  ''' <summary>
  ''' Sorters keep each list's sort state between column clicks; Load creates them before LoadData
  ''' fills and sorts the lists through them.
  ''' </summary>
  Private m_AddrListSorter As clsListViewSorter
  Private m_CodeListSorter As clsListViewSorter

  Private m_Scaler As New GuiScaler
  ''' <summary>
  ''' Mirrors the Apply/Cancel state set by SetChangedState; SaveData returns True without writing
  ''' anything while it is False.
  ''' </summary>
  Private m_InfoChanged As Boolean
  ''' <summary>
  ''' True while code fills controls, so change handlers don't count programmatic updates as edits;
  ''' LoadData saves and restores it, so a nested call leaves the caller's value intact.
  ''' </summary>
  Private m_IgnoreClicks As Boolean
#End Region

#Region "Form Processing"

  ''' <summary>
  ''' Base scaling runs first, then the new factor is recorded so UseLargeImages reflects it before
  ''' the button images are picked; both list views get their column widths scaled by the same
  ''' factor.
  ''' </summary>
  Protected Overrides Sub ScaleControl(factor As SizeF, specified As BoundsSpecified)
    Try
      ' Do the calculations just before applying the scaling factors to the controls.
      Call MyBase.ScaleControl(factor, specified)

      ' Apply scaling
      Call m_Scaler.AdjustCurrentFactor(factor)

      ' Setup scaling-related issues.
      Call SetupButtonImages()
      Call GuiScaler.ScaleListViewColumns(Me.lvAddr, factor)
      Call GuiScaler.ScaleListViewColumns(Me.lvCode, factor)

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub frmDevSuper_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Try
      ' Change handlers stay silent for the whole load; the Finally clears the flag even if
      ' loading throws.
      m_IgnoreClicks = True

      ' Setup info lists.
      m_AddrListSorter = New clsListViewSorter
      m_CodeListSorter = New clsListViewSorter

      ' Order matters: the sorters exist before LoadData sorts the lists, and SetupControls fills
      ' the threshold combo before FillProps selects a value in it.
      Call SetChangedState(False)
      Call SetupControls()
      Call LoadData(True)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    Finally
      m_IgnoreClicks = False
    End Try
  End Sub

  ''' <summary>
  ''' Must be assigned before the form loads, because Load reaches it through LoadData.
  ''' </summary>
  Public Property MacNum() As String
    Set(ByVal sMac As String)
      m_MacNum = sMac
    End Set
    Get
      Return m_MacNum
    End Get
  End Property
#End Region

#Region "Button and Menu Clicks"

  Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
    Try
      Call ApplyChanges()
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
    Try
      ' Cancel reapplies only the saved settings and checks; device info and list contents are not
      ' rebuilt, so unknown rows added since the last full load stay listed, unchecked unless they
      ' were saved.
      Call LoadData(False)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub cmdAll_Click(sender As Object, e As EventArgs) Handles cmdAll.Click
    Dim lv As ListView
    Dim lvi As ListViewItem

    Try
      ' Acts only on the list of the current mode; with no mode there is no list and the click
      ' does nothing. Each check change raises ItemChecked, which marks the form changed.
      lv = GetCurrentList()
      If lv IsNot Nothing Then

        For Each lvi In lv.Items
          ' Only rows whose state differs are touched, so rows already checked raise no event.
          If Not lvi.Checked Then
            lvi.Checked = True
          End If
        Next

      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub cmdNone_Click(sender As Object, e As EventArgs) Handles cmdNone.Click
    Dim lv As ListView
    Dim lvi As ListViewItem

    Try
      lv = GetCurrentList()
      If lv IsNot Nothing Then

        For Each lvi In lv.Items
          If lvi.Checked Then
            lvi.Checked = False
          End If
        Next
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub cmdAdd_Click(sender As Object, e As EventArgs) Handles cmdAdd.Click
    Try
      ' With no mode selected neither branch runs, so Add does nothing.
      Select Case m_CurrMode
      Case DevSuperModes.IPAddress
        Call AddExtraIPAddress()
      Case DevSuperModes.DialCode
        Call AddExtraDialCode()
      End Select

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub cmdDefaults_Click(sender As Object, e As EventArgs) Handles cmdDefaults.Click
    Try
      ' Passing Nothing makes FillProps show defaults built from the device feature set, and
      ' ChangeMode False keeps the current mode unless none is selected. m_IgnoreClicks is False
      ' here, so every control whose value changes raises its handler and marks the form changed.
      Call FillProps(Nothing, False)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Both removal paths act only on a single unknown row in the focused list, the same rows for
  ''' which ListView_MouseUp opens this menu.
  ''' </summary>
  Private Sub mnuRemove_Click(sender As Object, e As EventArgs) Handles mnuRemove.Click
    Try
      Select Case m_CurrMode
      Case DevSuperModes.IPAddress
        Call RemoveExtraIPAddress()
      Case DevSuperModes.DialCode
        Call RemoveExtraDialCode()
      End Select

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

#End Region

#Region "Control and List Events"

  Private Sub cboMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMode.SelectedIndexChanged
    Dim newMode As DevSuperModes

    Try
      ' Selections made by code during loading are skipped; FillProps sets m_CurrMode itself in
      ' that case.
      If Not m_IgnoreClicks Then
        ' Check for a mode change.
        newMode = CType(NO_MODE, DevSuperModes)

        ' A cleared selection maps to NO_MODE, which hides both lists in SetupForMode.
        If cboMode.SelectedItem IsNot Nothing Then
          newMode = CType(CType(cboMode.SelectedItem, clsItemForList).ItemVal, DevSuperModes)
        End If

        ' Switching modes leaves checks in the other list in place, but SaveData reads only the
        ' list of the new mode.
        If m_CurrMode <> newMode Then
          ' Save the current mode.
          m_CurrMode = newMode

          ' Setup the mode.
          Call SetupForMode()

          ' Setup and report info changes.
          Call SetChangedState(True)
        End If
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Marks the change, then enables or disables the message fields tied to this checkbox.
  ''' </summary>
  Private Sub chkSyslogErrors_CheckedChanged(sender As Object, e As EventArgs) Handles chkSyslogErrors.CheckedChanged
    Try
      If Not m_IgnoreClicks Then
        ' Setup and report info changes.
        Call SetChangedState(True)

        ' Update state of associated controls.
        Call SetupSyslogErrors()
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub chkSyslogSummary_CheckedChanged(sender As Object, e As EventArgs) Handles chkSyslogSummary.CheckedChanged
    Try
      If Not m_IgnoreClicks Then
        ' Setup and report info changes.
        Call SetChangedState(True)

        ' Update state of associated controls.
        Call SetupSyslogSummary()
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' One handler marks pending changes for the controls that need no other reaction.
  ''' </summary>
  Private Sub FieldChanged(eventSender As Object, e As EventArgs) Handles chkEnabled.CheckedChanged,
                                                                         cboFailThreshold.SelectedIndexChanged,
                                                                         txtSummaryPassMsg.TextChanged,
                                                                         txtSummaryFailMsg.TextChanged,
                                                                         txtSyslogPassMsg.TextChanged,
                                                                         txtSyslogFailMsg.TextChanged
    Try
      If Not m_IgnoreClicks Then
        Call SetChangedState(True)
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub lvAddr_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles lvAddr.ColumnClick
    Try
      ' The address column passes its own arguments to the sorter, and its cells carry the
      ' sequence tag set in AddAddressItem; the other columns use the default sort.
      If e.Column = Me.chAddr.Index Then
        Call m_AddrListSorter.SortOnColumnClick(Me.lvAddr, e.Column, False, True)
      Else
        Call m_AddrListSorter.SortOnColumnClick(Me.lvAddr, e.Column)
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub lvCode_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles lvCode.ColumnClick
    Try
      Call m_CodeListSorter.SortOnColumnClick(Me.lvCode, e.Column)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Shared by both lists; m_IgnoreClicks keeps the checks set by FillAddressList, FillCodeList and
  ''' SelectListItems during loading from counting as edits.
  ''' </summary>
  Private Sub ListView_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles lvAddr.ItemChecked, lvCode.ItemChecked
    Try
      If Not m_IgnoreClicks Then
        Call SetChangedState(True)
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub ListView_MouseUp(sender As Object, e As MouseEventArgs) Handles lvAddr.MouseUp, lvCode.MouseUp
    Dim lv As ListView
    Dim lvi As ListViewItem

    Try
      If e.Button = MouseButtons.Right Then
        If TypeOf sender Is ListView Then
          lv = CType(sender, ListView)

          ' Show the context menu only for a single selected unknown item.
          If lv.SelectedItems.Count = 1 Then
            ' The menu needs exactly one selected row, and the row under the pointer must be
            ' tagged unknown; right-clicking a row built from a database record (tag 0) shows
            ' nothing.
            lvi = lv.GetItemAt(e.X, e.Y)
            If lvi IsNot Nothing Then

              ' Val turns the Integer tag into a number for the comparison with UNKNOWN_TAG.
              If CInt(Val(lvi.Tag)) = UNKNOWN_TAG Then
                Me.cmSuper.Show(lv, New Point(e.X, e.Y))
              End If
            End If
          End If
        End If
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub txtAddItem_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtAddItem.KeyPress
    Try
      ' The filter helper receives the character code and leaves it at zero to reject the key. IP
      ' mode uses the IP variant, and every other mode uses the digit-only one. A zero code, or an
      ' exception, marks the key handled so the box drops it.
      Dim KeyAscii As Integer = AscW(e.KeyChar)
      If m_CurrMode = DevSuperModes.IPAddress Then
        Call Allow_IPDigits_Only(KeyAscii)
      Else
        Call Allow_Digits_Only(KeyAscii)
      End If
      If KeyAscii = 0 Then
        e.Handled = True
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      e.Handled = True
    End Try
  End Sub

#End Region

#Region "Super Address/Code Processing"

  ''' <summary>
  ''' Builds a two-column row (description, address) and tags the address cell with
  ''' DeviceSupport.BuildIPSeq for the sorter. Unknown rows get the fixed text "Unknown", CONF_COLOR
  ''' and UNKNOWN_TAG. Returns False only when an exception is caught.
  ''' </summary>
  Private Function AddAddressItem(IsUnknown As Boolean, ItemDesc As String, IPAddr As String,
                                  IsChecked As Boolean, EnsureVisible As Boolean) As Boolean

    Dim lvi As ListViewItem

    Try
      If IsUnknown Then
        ItemDesc = "Unknown"
      End If

      lvi = New ListViewItem(ItemDesc)
      ' Without this the item style would override the sub-item fore color set for unknown rows.
      lvi.UseItemStyleForSubItems = False
      lvi.SubItems.Add(IPAddr)

      ' Assign the sequence of the IP address to the Tag property.
      lvi.SubItems(Me.chAddr.Index).Tag = DeviceSupport.BuildIPSeq(IPAddr)
      lvi.Checked = IsChecked

      If IsUnknown Then
        ' Assign a brush color for the description text.
        lvi.SubItems(Me.chDevice.Index).ForeColor = CONF_COLOR
        lvi.Tag = UNKNOWN_TAG
      Else
        lvi.Tag = KNOWN_TAG
      End If

      ' Add the item.
      Me.lvAddr.Items.Add(lvi)
      ' Scrolls the new row into view; only rows the user just added pass True.
      If EnsureVisible Then
        lvi.EnsureVisible()
      End If

      Return True

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Same layout as AddAddressItem, for the code list and without a sort tag on the code cell.
  ''' </summary>
  Private Function AddCodeItem(IsUnknown As Boolean, ItemDesc As String, DialCode As String,
                               IsChecked As Boolean, EnsureVisible As Boolean) As Boolean
    Dim lvi As ListViewItem

    Try
      If IsUnknown Then
        ItemDesc = "Unknown"
      End If

      lvi = New ListViewItem(ItemDesc)
      lvi.UseItemStyleForSubItems = False
      lvi.SubItems.Add(DialCode)
      lvi.Checked = IsChecked

      If IsUnknown Then
        ' Assign a brush color for the description text.
        lvi.SubItems(Me.chDesc.Index).ForeColor = CONF_COLOR
        lvi.Tag = UNKNOWN_TAG
      Else
        lvi.Tag = KNOWN_TAG
      End If

      ' Add the item.
      Me.lvCode.Items.Add(lvi)
      If EnsureVisible Then
        lvi.EnsureVisible()
      End If

      Return True

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Validates the text box and rejects a code that any row already shows, known or unknown. It
  ''' then adds an unknown checked row and records the code in ADD_SUPER_CODES so later list fills
  ''' keep showing it. Returns True only when the row was added.
  ''' </summary>
  Private Function AddExtraDialCode() As Boolean
    Dim sCode As String
    Dim lvi As ListViewItem
    Dim AddOk As Boolean
    Dim IsPresent As Boolean

    Try
      AddOk = False
      IsPresent = False
      sCode = Trim(Me.txtAddItem.Text)
      ' The code must be all digits and exactly CURRENT_CODE_LENGTH long; shorter or longer input
      ' is refused with a message, never padded.
      If Not IsDigitString(sCode) Or Not (sCode.Length = CURRENT_CODE_LENGTH) Then
        MsgBox(String.Format("A {0} digit Dial Code is required.", _
                             CURRENT_CODE_LENGTH), MsgBoxStyle.Exclamation, "Invalid Dial Code")

      Else

        ' Writes the trimmed text back so the box shows what was checked.
        Me.txtAddItem.Text = sCode

        ' The duplicate test compares text exactly against the code column of every row.
        For Each lvi In Me.lvCode.Items
          If lvi.SubItems(Me.chCode.Index).Text = sCode Then
            IsPresent = True
            Exit For
          End If
        Next

        If IsPresent Then
          MsgBox("An entry for this Dial Code is already present.", MsgBoxStyle.Exclamation, "Dial Code Present")

        ElseIf Not AddCodeItem(True, String.Empty, sCode, True, True) Then
          MsgBox("The entered Dial Code could not be added.", MsgBoxStyle.Exclamation, "Data Error")

        Else
          AddOk = True
          Me.txtAddItem.Text = ""
          Call SetChangedState(True)
          ' Width -2 asks the ListView to auto-size the code column after the new entry.
          Me.lvCode.Columns(Me.chCode.Index).Width = -2

          ' The global list is appended to only when the code is absent, so repeated adds never
          ' duplicate it.
          If Not ADD_SUPER_CODES.Contains(sCode) Then
            ADD_SUPER_CODES.Add(sCode)
          End If
        End If
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return AddOk
  End Function

  ''' <summary>
  ''' IP counterpart of AddExtraDialCode: validates, normalizes, rejects duplicates, adds an unknown
  ''' checked row and records the address in ADD_SUPER_IPS.
  ''' </summary>
  Private Function AddExtraIPAddress() As Boolean
    Dim sIPAddr As String
    Dim lvi As ListViewItem
    Dim AddOk As Boolean
    Dim IsPresent As Boolean

    Try
      AddOk = False
      IsPresent = False
      sIPAddr = Trim(Me.txtAddItem.Text)
      If Not ValidIPString(sIPAddr) Then
        MsgBox("A valid IP Address is required.", MsgBoxStyle.Exclamation, "Invalid IP")

      Else
        ' Fix the sIPAddr to allow for missing leading zeros.
        sIPAddr = FixIP(sIPAddr)
        ' The FixIP form is written back and used for the duplicate test, so two inputs that FixIP
        ' turns into the same text count as one address.
        Me.txtAddItem.Text = sIPAddr

        For Each lvi In Me.lvAddr.Items
          If lvi.SubItems(Me.chAddr.Index).Text = sIPAddr Then
            IsPresent = True
            Exit For
          End If
        Next

        If IsPresent Then
          MsgBox("A device with this IP Address is already present.", MsgBoxStyle.Exclamation, "IP Address Present")

        ElseIf Not AddAddressItem(True, String.Empty, sIPAddr, True, True) Then
          MsgBox("The entered IP Address could not be added.", MsgBoxStyle.Exclamation, "Data Error")

        Else
          AddOk = True
          Me.txtAddItem.Text = ""
          Call SetChangedState(True)
          Me.lvAddr.Columns(Me.chAddr.Index).Width = -2

          If Not ADD_SUPER_IPS.Contains(sIPAddr) Then
            ADD_SUPER_IPS.Add(sIPAddr)
          End If

        End If
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return AddOk
  End Function

  ''' <summary>
  ''' Removes the selected unknown row from the code list and from ADD_SUPER_CODES, so a later list
  ''' fill no longer restores it; rows built from records are left alone.
  ''' </summary>
  Private Function RemoveExtraDialCode() As Boolean
    Dim sCode As String
    Dim lvi As ListViewItem
    Dim RemOK As Boolean
    Dim IsChk As Boolean

    Try
      RemOK = False

      ' Requires the code list to have focus and exactly one selected row; otherwise nothing is
      ' removed and False is returned.
      If Me.ActiveControl Is Me.lvCode Then
        If Me.lvCode.SelectedItems.Count = 1 Then
          lvi = Me.lvCode.SelectedItems(0)

          If lvi IsNot Nothing AndAlso CInt(Val(lvi.Tag)) = UNKNOWN_TAG Then
            sCode = lvi.SubItems(Me.chCode.Index).Text
            IsChk = lvi.Checked

            ' Remove the item.
            Me.lvCode.Items.Remove(lvi)
            RemOK = True
            ' Removing an unchecked row does not change what would be saved, so only a checked row
            ' marks the form changed.
            If IsChk Then
              Call SetChangedState(True)
            End If

            ADD_SUPER_CODES.Remove(sCode)
          End If
        End If
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return RemOK
  End Function

  ''' <summary>
  ''' Mirror of RemoveExtraDialCode for the address list and ADD_SUPER_IPS.
  ''' </summary>
  Private Function RemoveExtraIPAddress() As Boolean
    Dim sIP As String
    Dim lvi As ListViewItem
    Dim RemOK As Boolean
    Dim IsChk As Boolean

    Try
      RemOK = False

      If Me.ActiveControl Is Me.lvAddr Then
        If Me.lvAddr.SelectedItems.Count = 1 Then
          lvi = Me.lvAddr.SelectedItems(0)

          If lvi IsNot Nothing AndAlso CInt(Val(lvi.Tag)) = UNKNOWN_TAG Then
            sIP = lvi.SubItems(Me.chAddr.Index).Text
            IsChk = lvi.Checked

            ' Remove the item.
            Me.lvAddr.Items.Remove(lvi)
            RemOK = True
            If IsChk Then
              Call SetChangedState(True)
            End If

            ' Remove the address from the global to be added list.
            ADD_SUPER_IPS.Remove(sIP)
          End If
        End If
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return RemOK
  End Function

#End Region

#Region "Supervision"

  ''' <summary>
  ''' Reloads the form from the database. With InitDevice it reads the device record and features
  ''' again and rebuilds both lists; without it, it only reapplies the saved settings and checks.
  ''' Any failed read makes it return False, but the Finally blocks still leave the controls
  ''' consistent.
  ''' </summary>
  Public Function LoadData(InitDevice As Boolean) As Boolean
    Dim SupportedModes As List(Of DevSuperModes)
    Dim DevSuperMainSupported As Boolean
    Dim RebootRec As dbBox = Nothing
    Dim SuperProps As dbDevSuperProps = Nothing
    Dim FeatTypesForGroup As List(Of FeatureTypes)
    Dim IgnoreState As Boolean

    Try
      LoadData = True

      ' Prevent button events from registering.
      IgnoreState = m_IgnoreClicks
      ' The caller's flag was saved just above and is restored at the end, not forced to False;
      ' Load relies on staying silenced until its own Finally.
      m_IgnoreClicks = True

      ' Start with any modes supported by the connected device.  Any item
      ' not recognized for the device will be handled as unknown.
      SupportedModes = New List(Of DevSuperModes)

      ' Clears the cached device data first, so a failed read keeps no values from an earlier
      ' load.
      If InitDevice Then
        Try
          m_DevType = -1
          m_CurrMode = CType(NO_MODE, DevSuperModes)
          m_VersObj = Nothing
          m_FeatSet = Nothing

          ' Without a box record no mode is offered; the Finally below then empties the combo and
          ' lists and hides the settings.
          If Not dbAccess.Boxes_GetItem(RebootRec, m_MacNum) Then
            LoadData = False
          Else
            m_DevType = RebootRec.DevType
            m_VersObj = RebootRec.GetVersion

            FeatTypesForGroup = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.DeviceSupervision)
            If Not dbAccess.Features_GetDeviceSet(m_FeatSet, m_MacNum, FeatTypesForGroup, False) Then
              LoadData = False

            ElseIf DEVINFO(m_DevType).DevSuper_Main.HasFeature(m_FeatSet, m_VersObj) Then

              ' Device supports Supervision.
              DevSuperMainSupported = True

              ' A mode is offered only when the device type reports that feature for this feature
              ' set and version; a device with supervision but neither mode shows the settings
              ' with an empty mode combo.
              If DEVINFO(m_DevType).DevSuper_IPMode.HasFeature(m_FeatSet, m_VersObj) Then
                SupportedModes.Add(DevSuperModes.IPAddress)
              End If
              If DEVINFO(m_DevType).DevSuper_CodeMode.HasFeature(m_FeatSet, m_VersObj) Then
                SupportedModes.Add(DevSuperModes.DialCode)
              End If
            End If
          End If

        Catch ex As Exception
          LoadData = False
          Trace.WriteLine(ex.ToString)
        Finally
          ' Runs after a failure too, so the combo, lists and visibility always match what was
          ' found.
          Call FillModeList(SupportedModes)
          Call FillItemLists(SupportedModes)
          Call SetMainControlStates(DevSuperMainSupported)
        End Try
      End If

      ' When the settings read fails, FillProps receives Nothing and shows defaults instead.
      If Not dbAccess.DevSuperProps_GetItem(Me.m_MacNum, SuperProps) Then
        LoadData = False
        SuperProps = Nothing
      End If
      ' FillProps must come before SelectListItems because it sets m_CurrMode, which decides which
      ' list and item type SelectListItems loads.
      If Not FillProps(SuperProps, True) Then
        LoadData = False
      End If

      If Not SelectListItems() Then
        LoadData = False
      End If

    Catch ex As Exception
      LoadData = False
      Trace.WriteLine(ex.ToString)
    Finally
      ' Set states to current mode.
      Call SetupForMode()
      ' Applies the visibility and enabled states for the values just loaded, even after an
      ' exception.
      Call SetupSyslogErrors()
      Call SetupSyslogSummary()

      ' Loading never counts as an edit, so the changed state is cleared last.
      Call SetChangedState(False)

      m_IgnoreClicks = IgnoreState
    End Try
  End Function

  ''' <summary>
  ''' Writes the edited settings and the checked items of the current mode. MsgShown tells the
  ''' caller that a message was already displayed, so ApplyChanges skips its generic one. Returns
  ''' True when nothing changed or when the transaction commits.
  ''' </summary>
  Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
    Dim TrnStarted As Boolean
    Dim TrnStage As String = ""
    Dim SuperProps As dbDevSuperProps
    Dim SuperItem As dbDevSuperItem = Nothing
    Dim SuperItemList As HashSet(Of String) = Nothing
    Dim SuperItems As List(Of dbDevSuperItem) = Nothing
    Dim UseData As Boolean
    Dim UseList As ListView
    Dim UseColInd As Integer
    Dim ItemText As String
    Dim lvi As ListViewItem

    Try
      SaveData = False
      MsgShown = False
      UseData = True
      If Not m_InfoChanged Then
        SaveData = True

      ElseIf CType(m_CurrMode, Integer) < 0 Or m_CurrMode = NO_MODE Then
        ' Reached when the mode is NO_MODE (-1) or any other negative value; nothing is written.
        MsgShown = True
        UseData = False
        MsgBox("A valid Supervision Mode is required.", MsgBoxStyle.Exclamation, "Invalid Data")

      Else
        Me.Cursor = Cursors.WaitCursor

        ' Get the new selected device settings.
        SuperProps = New dbDevSuperProps
        ' Starts from defaults for the feature set; a blank message box below keeps the default
        ' message instead of saving blank text.
        Call InitDefaults(SuperProps, m_FeatSet)

        SuperProps.MacNum = Me.m_MacNum
        SuperProps.SuperMode = m_CurrMode
        SuperProps.SuperEnabled = Me.chkEnabled.Checked
        SuperProps.SyslogErrors = Me.chkSyslogErrors.Checked
        SuperProps.SyslogSummary = Me.chkSyslogSummary.Checked
        If Not String.IsNullOrWhiteSpace(Me.txtSyslogFailMsg.Text) Then
          SuperProps.SyslogFailMsg = Me.txtSyslogFailMsg.Text
        End If
        If Not String.IsNullOrWhiteSpace(Me.txtSyslogPassMsg.Text) Then
          SuperProps.SyslogPassMsg = Me.txtSyslogPassMsg.Text
        End If
        If Not String.IsNullOrWhiteSpace(Me.txtSummaryFailMsg.Text) Then
          SuperProps.SummaryFailMsg = Me.txtSummaryFailMsg.Text
        End If
        If Not String.IsNullOrWhiteSpace(Me.txtSummaryPassMsg.Text) Then
          SuperProps.SummaryPassMsg = Me.txtSummaryPassMsg.Text
        End If
        If Me.cboFailThreshold.SelectedItem IsNot Nothing Then
          ' The threshold combo holds Integer items 2 to 10, so the selected item converts
          ' directly.
          SuperProps.FailThreshold = CType(Me.cboFailThreshold.SelectedItem, Integer)
        End If

        ' Get the new selected device items.
        SuperItemList = New HashSet(Of String)
        SuperItems = New List(Of dbDevSuperItem)

        UseList = GetCurrentList()
        UseColInd = GetItemTextIndex()

        ' Only the list of the current mode is read; checks left in the other list are ignored.
        If UseList IsNot Nothing And UseColInd >= 0 Then
          If UseList.CheckedItems.Count > 0 Then

            For Each lvi In UseList.Items
              If lvi.Checked Then
                ItemText = lvi.SubItems(UseColInd).Text

                ' Blank texts are skipped and each text is stored once, so a dial code shown on
                ' two channel rows yields a single item.
                If Not String.IsNullOrWhiteSpace(ItemText) Then
                  If Not SuperItemList.Contains(ItemText) Then

                    SuperItem = New dbDevSuperItem
                    SuperItem.MacNum = Me.m_MacNum
                    SuperItem.ItemText = ItemText
                    SuperItem.ItemType = m_CurrMode

                    SuperItems.Add(SuperItem)
                    SuperItemList.Add(ItemText)

                  End If
                End If
              End If
            Next

          End If
        End If

        ' More than 1000 distinct checked items are refused before any transaction starts; 1001
        ' checked rows show the message and return False with MsgShown True.
        If SuperItems.Count > 1000 Then
          MsgShown = True
          UseData = False

          MsgBox(String.Format("There are {0} items selected.  The max allowed is {1}.",
                               SuperItems.Count,
                               1000),
                               MsgBoxStyle.Exclamation, "Max Items Exceeded")

        ElseIf Not CType(dbAccess, AccessHost).Transaction_Begin(TrnStage) Then
          ' If the transaction can't start, nothing is written and False returns without a
          ' message, so ApplyChanges shows its generic one.
          UseData = False
        Else

          ' Add the new set.
          If UseData AndAlso Not dbAccess.DevSuperProps_AddEdit(SuperProps) Then
            UseData = False
          End If

          ' Items are replaced wholesale: every stored item for the device is deleted and the
          ' checked ones added, so rows left unchecked disappear from the database. Each step is
          ' skipped once an earlier one fails.
          If UseData AndAlso Not dbAccess.DevSuperItems_DeleteAll(Me.m_MacNum) Then
            UseData = False
          End If

          If UseData AndAlso Not dbAccess.DevSuperItems_Add(SuperItems) Then
            UseData = False
          End If

          ' Flags the box for an update inside the same transaction, so the flag persists only if
          ' the settings do.
          If UseData AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
            UseData = False
          End If

          ' Any failed step rolls back all of them; otherwise the return value is the commit
          ' result.
          If Not UseData Then
            Call CType(dbAccess, AccessHost).Transaction_Rollback()
          Else
            SaveData = CType(dbAccess, AccessHost).Transaction_Commit
            If SaveData Then
              ' After a commit the form is no longer dirty, and the main form is told the unit
              ' needs an update.
              Call SetChangedState(False)

              ' Update the unit.
              Call frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
            End If
          End If
        End If

      End If
    Catch ex As Exception
      ' An exception rolls back using the stage text passed to Transaction_Begin, and the result
      ' stays False.
      Call CType(dbAccess, AccessHost).Transaction_Rollback(TrnStage)
      Trace.WriteLine(ex.ToString)
    Finally
      ' Restores the cursor on every path, including those that never set the wait cursor.
      Cursor = Cursors.Default
    End Try
  End Function

  ''' <summary>
  ''' Returns the save result. A save with no pending changes counts as success, and the generic
  ''' failure message appears only when SaveData failed without showing its own.
  ''' </summary>
  Private Function ApplyChanges() As Boolean
    Dim SaveOk As Boolean
    Dim MsgShown As Boolean

    Try
      SaveOk = SaveData(MsgShown)
      If Not SaveOk And Not MsgShown Then
        MsgBox("Modified settings could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return SaveOk
  End Function

#End Region

#Region "Items and Modes"

  ''' <summary>
  ''' Rebuilds the address list. Every loaded box whose type can be supervised, except this device,
  ''' becomes a known row. Each address from ADD_SUPER_IPS that no box uses then becomes an unknown
  ''' row. With IsSupported False the list is only cleared. Rows start unchecked; SelectListItems
  ''' applies the checks later.
  ''' </summary>
  Private Function FillAddressList(IsSupported As Boolean) As Boolean
    Dim RetVal As Boolean
    Dim IPAddList As List(Of dbBoxBasic) = Nothing
    Dim BoxRec As dbBoxBasic
    Dim sIPAddr As String
    Dim sInfo As String
    Dim ExtraIPs As HashSet(Of String)

    Try
      RetVal = True

      Me.lvAddr.BeginUpdate()
      ' Detaching the sorter keeps each Add from re-sorting; the list is sorted once at the end.
      Me.lvAddr.ListViewItemSorter = Nothing
      Me.lvAddr.Items.Clear()

      If IsSupported Then
        ' Add additional entries.
        ExtraIPs = ADD_SUPER_IPS.ToHashSet

        ' ExtraIPs is a copy of the global extras. Addresses used by a listed box are removed from
        ' the copy, so each address appears only once and the global list itself is unchanged.
        If Not dbAccess.Boxes_GetLoadedIPRecs(True, DevConditionTypes.AnyDevice, IPAddList) Then
          RetVal = False

        ElseIf IPAddList.Count > 0 Then

          For Each BoxRec In IPAddList
            If DEVINFO(BoxRec.DevType).CanBeSupervised Then
              ' Don't show the unit address, no point in boxes monitoring themselves.
              If Not BoxRec.MacNum = m_MacNum Then

                sInfo = BoxRec.ToString
                sIPAddr = BoxRec.IPAddr

                If Not AddAddressItem(False, sInfo, sIPAddr, False, False) Then
                  RetVal = False
                ElseIf ExtraIPs.Count > 0 Then
                  ' If this IP is in the list of addresses, remove it.
                  ExtraIPs.Remove(sIPAddr)
                End If
              End If
            End If
          Next
        End If

        ' If there are any unused IP addresses list them.
        If ExtraIPs.Count > 0 Then

          ' The extras still left are added unchecked as unknown rows; with extras A and B and a
          ' box using A, only B is added here.
          For Each sIPAddr In ExtraIPs
            If Not AddAddressItem(True, String.Empty, sIPAddr, False, False) Then
              RetVal = False
            End If
          Next
        End If
      End If

      ' Adjust the address column width.
      Me.lvAddr.Columns(Me.chAddr.Index).Width = -2

      ' Sort the list for display.
      Call m_AddrListSorter.SortListView(Me.lvAddr)

      Return RetVal

    Catch ex As Exception
      RetVal = False
      Trace.WriteLine(ex.ToString)
      Return False

    Finally
      ' EndUpdate runs in the Finally, so drawing resumes even when filling throws.
      Me.lvAddr.EndUpdate()
    End Try
  End Function

  ''' <summary>
  ''' Rebuilds the dial code list from channel records. A channel gets a known row when it has a
  ''' dial code, its device type can be supervised and it is in service, with a description built
  ''' below. Codes from ADD_SUPER_CODES that no channel uses are then added as unknown rows.
  ''' Channels sharing a code each get their own row.
  ''' </summary>
  Private Function FillCodeList(IsSupported As Boolean) As Boolean
    Dim RetVal As Boolean

    Dim DialCode As String
    Dim DevSec As Integer
    Dim ChanNum As Integer
    Dim sMacNum As String
    Dim Desc As String
    Dim ChanInfo As dbChannelInfo
    Dim ItemDesc As String
    Dim UseVTI As String
    Dim ChanList As List(Of Integer) = Nothing
    Dim ChanInfoList As List(Of dbChannelInfo) = Nothing
    Dim SectionList As Dictionary(Of String, List(Of Integer))
    Dim FeatDict As Dictionary(Of String, FeatureSet) = Nothing
    Dim TypeList As List(Of FeatureTypes)
    Dim HasCID As Boolean
    Dim UseVersion As Version
    Dim CurrFeatures As FeatureSet
    Dim HasService As Boolean
    Dim ExtraCodes As HashSet(Of String)

    Try
      RetVal = True

      Me.lvCode.BeginUpdate()
      Me.lvCode.ListViewItemSorter = Nothing
      Me.lvCode.Items.Clear()

      If IsSupported Then
        ' Add additional entries.
        ExtraCodes = ADD_SUPER_CODES.ToHashSet

        If Not dbAccess.Channels_GetInfo(ChanInfoList) Then
          RetVal = False

        ElseIf ChanInfoList.Count > 0 Then

          ' Get the features for the device so we can check
          ' for the appropriate features.
          SectionList = New Dictionary(Of String, List(Of Integer))
          ' Feature sets for the VPH group are read for all devices in one call and looked up per
          ' MAC below; if the read fails RetVal becomes False, but channels are still listed, with
          ' CurrFeatures Nothing for any MAC not found.
          TypeList = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.VPH)

          If TypeList.Count > 0 AndAlso
            Not dbAccess.Features_GetMultiSet(FeatDict, TypeList, Nothing, False) Then

            ' Get the feature information for devices that have this feature.  This
            '  is a conditional feature and is not applied to all devices.
            RetVal = False
          End If

          For Each ChanInfo In ChanInfoList
            ' Features, CID and service flags are reset for each channel, so nothing carries over
            ' from the previous record.
            CurrFeatures = Nothing

            ' Initialize for false.
            HasCID = False
            HasService = False

            With ChanInfo
              sMacNum = .MacNum
              DevSec = .DevType
              ChanNum = .Channel
              DialCode = .DialCode
              ItemDesc = String.Empty
              UseVersion = .GetVersion

              If DEVINFO(DevSec).CanBeSupervised AndAlso
                Not String.IsNullOrWhiteSpace(DialCode) Then

                If FeatDict IsNot Nothing AndAlso FeatDict.ContainsKey(sMacNum) Then
                  CurrFeatures = FeatDict.Item(sMacNum)
                End If

                ' A device without serial cards always counts as in service; whether its CID
                ' applies depends only on AllowChannelCID for its features and version.
                If Not DEVINFO(DevSec).HasSerialCards Then
                  HasService = True
                  HasCID = DEVINFO(DevSec).AllowChannelCID(CurrFeatures, UseVersion)

                Else
                  ' For serial-card devices a channel counts only if the card config reports a
                  ' station on it, and its CID also needs an input on that channel.
                  If DEVINFO(DevSec).CardInfo IsNot Nothing Then

                    ' Get the section config if needed.
                    If SectionList.ContainsKey(sMacNum) Then
                      ' The card config is read once per MAC and cached in SectionList. A failed
                      ' read is not cached, so it is retried for the next channel of that device,
                      ' and HasStation receives Nothing.
                      ChanList = SectionList.Item(sMacNum)
                    Else
                      ChanList = New List(Of Integer)
                      If dbAccess.SerialCards_GetConfig(sMacNum, DevSec, ChanList) Then
                        SectionList.Add(sMacNum, ChanList)
                      Else
                        ChanList = Nothing
                      End If
                    End If

                    ' If the channel is present, mark it.
                    If DEVINFO(DevSec).CardInfo.HasStation(ChanNum, ChanList) Then
                      HasService = True

                      If DEVINFO(DevSec).AllowChannelCID(CurrFeatures, UseVersion) AndAlso
                        DEVINFO(DevSec).CardInfo.HasInput(ChanNum, ChanList) Then
                        HasCID = True
                      End If
                    End If
                  End If
                End If

                If HasService Then

                  ' The description is built from the CID name (when CID applies) and the channel
                  ' description. CID "Front" with description "Front Desk" gives "Front Desk". CID
                  ' "Lobby" with "Door" gives "Lobby - ( Door )". Texts equal apart from case keep
                  ' the CID name.
                  If String.IsNullOrWhiteSpace(ItemDesc) Then
                    If HasCID Then
                      ' Start with the CID name.
                      ItemDesc = .CIDName
                    End If
                  End If

                  Desc = .Description
                  If Not String.IsNullOrWhiteSpace(Desc) Then

                    ' Combine the info as needed.
                    If String.IsNullOrWhiteSpace(ItemDesc) Then
                      ItemDesc = Desc

                    ElseIf StrComp(ItemDesc, Desc, CompareMethod.Text) <> 0 Then
                      If ItemDesc.Length < Desc.Length AndAlso
                        Desc.StartsWith(ItemDesc, StringComparison.Ordinal) Then

                        ' If the existing item description is more or less
                        ' a partial description of the new one (ie more 
                        ' detailed), use the new entry as a replacement.
                        ItemDesc = Desc

                      Else
                        ' Descriptions are different, use both.
                        ItemDesc = ItemDesc & " - ( " & Desc & " )"
                      End If
                    End If
                  End If


                  ' With neither text, the box name is used, or the MAC when that is blank,
                  ' followed by the port string; box name "Shop" with port string "2" gives "Shop
                  ' : Channel 2".
                  If String.IsNullOrWhiteSpace(ItemDesc) Then
                    ' No description, give one.
                    ItemDesc = .BoxName

                    If String.IsNullOrWhiteSpace(ItemDesc) Then
                      ItemDesc = sMacNum
                    End If

                    ' Add the channel info if available.
                    UseVTI = DEVINFO.GetPortIndexString(DevSec, ChanNum, -1)
                    ItemDesc = ItemDesc & " : Channel " & UseVTI
                  End If

                  ' A code used by a channel is dropped from the extras copy, so it is not listed
                  ' again as unknown.
                  If Not AddCodeItem(False, ItemDesc, DialCode, False, False) Then
                    RetVal = False

                  ElseIf ExtraCodes.Count > 0 Then
                    ' If this code is in the list of extras, remove it.
                    ExtraCodes.Remove(DialCode)
                  End If
                End If
              End If
            End With
          Next
        End If

        ' If there are any unused Dial Codes list them.
        If ExtraCodes.Count > 0 Then

          ' Leftover extras are added unchecked; with extras 1234 and 5678 and a channel using
          ' 1234, only 5678 is added as Unknown.
          For Each DialCode In ExtraCodes
            If Not AddCodeItem(True, String.Empty, DialCode, False, False) Then
              RetVal = False
            End If
          Next
        End If
      End If

      ' Adjust the code column width.
      Me.lvCode.Columns(Me.chCode.Index).Width = -2

      ' Sort the list for display.
      Call m_CodeListSorter.SortListView(Me.lvCode)

      Return RetVal

    Catch ex As Exception
      RetVal = False
      Trace.WriteLine(ex.ToString)
      Return False

    Finally
      Me.lvCode.EndUpdate()
    End Try
  End Function

  ''' <summary>
  ''' Fills both lists whatever the current mode, each with data only when its mode is supported; a
  ''' Nothing list just clears both. Both fills run even when the first fails.
  ''' </summary>
  Private Function FillItemLists(ValidModes As List(Of DevSuperModes)) As Boolean
    Dim RetVal As Boolean

    Try
      RetVal = True

      If ValidModes Is Nothing Then
        ValidModes = New List(Of DevSuperModes)
      End If

      If Not FillAddressList(ValidModes.Contains(DevSuperModes.IPAddress)) Then
        RetVal = False
      End If
      If Not FillCodeList(ValidModes.Contains(DevSuperModes.DialCode)) Then
        RetVal = False
      End If

    Catch ex As Exception
      RetVal = False
      Trace.WriteLine(ex.ToString)
    End Try

    Return RetVal
  End Function

  ''' <summary>
  ''' Adds one combo entry per supported mode; each item carries the mode's integer value, which
  ''' cboMode_SelectedIndexChanged and SelectComboByValue read back. Modes other than the two
  ''' handled ones are skipped, and an empty or Nothing list leaves the combo empty.
  ''' </summary>
  Private Function FillModeList(ValidModes As List(Of DevSuperModes)) As Boolean
    Dim SuperMode As DevSuperModes
    Dim ItemText As String

    Try
      FillModeList = True

      cboMode.BeginUpdate()
      cboMode.Items.Clear()

      If ValidModes IsNot Nothing Then
        For Each SuperMode In ValidModes
          Select Case SuperMode
          Case DevSuperModes.IPAddress
            ItemText = "IP Address Supervision"
          Case DevSuperModes.DialCode
            ItemText = "Dial Code Supervision"
          Case Else
            ItemText = String.Empty
          End Select

          If Not String.IsNullOrWhiteSpace(ItemText) Then
            cboMode.Items.Add(New clsItemForList(CInt(SuperMode), ItemText))
          End If
        Next
      End If

    Catch ex As Exception
      FillModeList = False
      Trace.WriteLine(ex.ToString)
      Return False

    Finally
      cboMode.EndUpdate()
    End Try
  End Function

#End Region

#Region "GUI Support Functions"

  ''' <summary>
  ''' Copies a settings record onto the controls, or defaults built from m_FeatSet when PropsRec is
  ''' Nothing. The mode comes from the record only when ChangeMode is True or no mode is selected.
  ''' Returns False when the mode or the threshold is not found in its combo.
  ''' </summary>
  Private Function FillProps(PropsRec As dbDevSuperProps, ChangeMode As Boolean) As Boolean
    Dim RetVal As Boolean

    Try
      RetVal = True

      If PropsRec Is Nothing Then
        PropsRec = New dbDevSuperProps
        Call InitDefaults(PropsRec, Me.m_FeatSet)

        PropsRec.MacNum = Me.m_MacNum
      End If

      If ChangeMode Or cboMode.SelectedItem Is Nothing Then
        ' A saved mode that the combo does not offer clears the selection and sets NO_MODE, so
        ' SaveData will demand a mode.
        If SelectComboByValue(Me.cboMode, PropsRec.SuperMode) Then
          m_CurrMode = CType(PropsRec.SuperMode, DevSuperModes)
        Else
          RetVal = False
          m_CurrMode = CType(NO_MODE, DevSuperModes)
          Me.cboMode.SelectedIndex = -1
        End If
      End If

      Me.chkEnabled.Checked = PropsRec.SuperEnabled
      Me.chkSyslogErrors.Checked = PropsRec.SyslogErrors
      Me.txtSyslogFailMsg.Text = PropsRec.SyslogFailMsg
      Me.txtSyslogPassMsg.Text = PropsRec.SyslogPassMsg
      Me.chkSyslogSummary.Checked = PropsRec.SyslogSummary
      Me.txtSummaryFailMsg.Text = PropsRec.SummaryFailMsg
      Me.txtSummaryPassMsg.Text = PropsRec.SummaryPassMsg

      ' A threshold not found in the combo falls back to 2, the first entry SetupControls adds.
      If Not SelectComboValue(Me.cboFailThreshold, PropsRec.FailThreshold) Then
        RetVal = False
        Call SelectComboValue(Me.cboFailThreshold, 2)
      End If

    Catch ex As Exception
      RetVal = False
      Trace.WriteLine(ex.ToString)
      Return False
    End Try

    Return RetVal
  End Function

  ''' <summary>
  ''' Maps the current mode to its list; Nothing for NO_MODE, which callers treat as no list to act
  ''' on.
  ''' </summary>
  Private Function GetCurrentList() As ListView
    Select Case m_CurrMode
    Case DevSuperModes.IPAddress
      Return Me.lvAddr
    Case DevSuperModes.DialCode
      Return Me.lvCode
    Case Else
      Return Nothing
    End Select
  End Function

  ''' <summary>
  ''' Column whose text identifies an item in the list from GetCurrentList; -1 without a mode.
  ''' </summary>
  Private Function GetItemTextIndex() As Integer
    Select Case m_CurrMode
    Case DevSuperModes.IPAddress
      Return Me.chAddr.Index
    Case DevSuperModes.DialCode
      Return Me.chCode.Index
    Case Else
      Return -1
    End Select
  End Function

  ''' <summary>
  ''' Checks the rows matching the items saved for the current mode. Saved items with no row are
  ''' added as checked unknown rows. All checks in both lists are cleared first. Returns False if
  ''' the read or an add fails.
  ''' </summary>
  Private Function SelectListItems() As Boolean
    Dim SelList As HashSet(Of String) = Nothing
    Dim ActiveList As ListView
    Dim ColInd As Integer
    Dim ListItemText As String
    Dim lvi As ListViewItem
    Dim InList As HashSet(Of String) = Nothing
    Dim SortedList As List(Of String)

    Try
      SelectListItems = True

      ' First , reset all parts of the list.
      If Me.lvAddr.CheckedItems.Count > 0 Then
        For Each lvi In Me.lvAddr.Items
          lvi.Checked = False
        Next
      End If
      If Me.lvCode.CheckedItems.Count > 0 Then
        For Each lvi In Me.lvCode.Items
          lvi.Checked = False
        Next
      End If

      ' Get the selected items for the list.
      If Not dbAccess.DevSuperItems_GetValues(m_MacNum, m_CurrMode, SelList) Then
        SelectListItems = False
      ElseIf SelList.Count > 0 Then
        ' Enable the appropriate items and add unknown ones.
        ActiveList = GetCurrentList()
        ColInd = GetItemTextIndex()

        If ActiveList IsNot Nothing And ColInd >= 0 Then

          ' Hang on to the entries selected by the user to see if there are any missing.
          InList = New HashSet(Of String)

          For Each lvi In ActiveList.Items
            ' Get the item value text of interest.  This text is expected to match
            ' the selected text.
            ListItemText = lvi.SubItems(ColInd).Text

            ' Saved {1234, 9999} against rows 1234, 1234, 5678 checks both 1234 rows (the second
            ' through InList) and leaves 5678 unchecked; 9999 stays in SelList for the unknown
            ' rows below.
            If SelList.Contains(ListItemText) Then
              ' Item found in SelList, mark it and remove it.
              lvi.Checked = True

              ' Remove the item from the selected list.
              SelList.Remove(ListItemText)

              ' Keep track of this one in case the list has duplicates.
              InList.Add(ListItemText)

            ElseIf InList.Contains(ListItemText) Then
              ' The item matches one already in the list, enable the same.
              lvi.Checked = True
            End If
          Next

          If SelList.Count > 0 Then
            ' Any remaining items in SelList represent invalid items
            ' that were selected but have subsequently been deleted.
            ' Add them as unknown items.

            ' First sort them for neatness.
            SortedList = SelList.ToList
            ' Leftovers are added in text order, checked, without scrolling to them.
            SortedList.Sort()

            For Each ListItemText In SortedList
              Select Case m_CurrMode
              Case DevSuperModes.IPAddress
                If Not AddAddressItem(True, String.Empty, ListItemText, True, False) Then
                  SelectListItems = False
                End If
              Case DevSuperModes.DialCode
                If Not AddCodeItem(True, String.Empty, ListItemText, True, False) Then
                  SelectListItems = False
                End If
              End Select
            Next
          End If
        End If
      End If

    Catch ex As Exception
      SelectListItems = False
      Trace.WriteLine(ex.ToString)
    End Try
  End Function

  ''' <summary>
  ''' Central point for the dirty state. Tells the main form, enables Apply and Cancel only while
  ''' changes are pending, and sets the flag SaveData tests. Returns True unless one of these steps
  ''' throws.
  ''' </summary>
  Private Function SetChangedState(ChangedState As Boolean) As Boolean
    Try
      ' Remember the state on the main form.
      Call frmMaine.DefInstance.SetChangesPending(ChangedState)

      ' Enable the apply and cancel buttons if possible.
      cmdApply.Enabled = ChangedState
      cmdCancel.Enabled = ChangedState

      ' Save the state when the apply/cancel buttons are used.
      m_InfoChanged = ChangedState

      Return True

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Hides the settings, items and buttons when the device lacks supervision, so nothing can be
  ''' edited or applied.
  ''' </summary>
  Private Sub SetMainControlStates(AllowControls As Boolean)
    Try
      gbSettings.Visible = AllowControls
      gbItems.Visible = AllowControls
      PanelButtons.Visible = AllowControls

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Chooses button images to match the current scale; ScaleControl calls it after updating the
  ''' factor.
  ''' </summary>
  Private Sub SetupButtonImages()
    Try
      If m_Scaler.UseLargeImages Then
        cmdApply.Image = My.Resources.ApplyLarge
        cmdCancel.Image = My.Resources.CancelLarge
      Else
        cmdApply.Image = My.Resources.ApplySmall
        cmdCancel.Image = My.Resources.CancelSmall
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' One-time setup from Load: context menu renderer, a 50-character limit on the four message
  ''' boxes, and threshold choices 2 to 10 with 2 selected.
  ''' </summary>
  Private Function SetupControls() As Boolean
    Try
      ' Apply the rendering style.
      cmSuper.RenderMode = GetRenderMode()

      Me.txtSyslogFailMsg.MaxLength = 50
      Me.txtSyslogPassMsg.MaxLength = 50
      Me.txtSummaryFailMsg.MaxLength = 50
      Me.txtSummaryPassMsg.MaxLength = 50

      Me.cboFailThreshold.Items.Clear()
      For iLoop As Integer = 2 To 10
        Me.cboFailThreshold.Items.Add(iLoop)
      Next
      Me.cboFailThreshold.SelectedIndex = 0

      Return True

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Shows the list and add controls for the current mode, or the message panel when there is none.
  ''' Clears the add text and any selection in both lists first, so the remove paths start with
  ''' nothing selected.
  ''' </summary>
  Private Sub SetupForMode()
    Try
      ' Blank the add text.
      Me.txtAddItem.Text = ""

      ' Remove any current selections.
      Me.lvAddr.SelectedItems.Clear()
      Me.lvCode.SelectedItems.Clear()

      Select Case m_CurrMode
      Case DevSuperModes.IPAddress
        Me.lvAddr.Visible = True
        Me.lvCode.Visible = False
        Me.PanelItems.Visible = True
        Me.PanelMsg.Visible = False

        ' 15 characters fits a dotted address with three digits in each of its four parts.
        Me.txtAddItem.MaxLength = 15
        Me.cmdAdd.Text = "Add IP"

      Case DevSuperModes.DialCode
        Me.lvAddr.Visible = False
        Me.lvCode.Visible = True
        Me.PanelItems.Visible = True
        Me.PanelMsg.Visible = False
        Me.txtAddItem.MaxLength = CURRENT_CODE_LENGTH
        Me.cmdAdd.Text = "Add Code"

      Case Else
        Me.lvAddr.Visible = False
        Me.lvCode.Visible = False
        Me.PanelItems.Visible = False
        Me.PanelMsg.Visible = True
        Me.cmdAdd.Text = "Add"
      End Select

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Enables the syslog message fields only while syslog errors is checked; LoadData also calls it
  ''' after loading.
  ''' </summary>
  Private Sub SetupSyslogErrors()
    Dim SyslogOn As Boolean

    Try
      SyslogOn = Me.chkSyslogErrors.Checked
      Me.lblSyslogFailMsg.Enabled = SyslogOn
      Me.txtSyslogFailMsg.Enabled = SyslogOn
      Me.lblSyslogPassMsg.Enabled = SyslogOn
      Me.txtSyslogPassMsg.Enabled = SyslogOn

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Enables the summary message fields only while the summary checkbox is checked, matching
  ''' SetupSyslogErrors.
  ''' </summary>
  Private Sub SetupSyslogSummary()
    Dim SummaryOn As Boolean

    Try
      SummaryOn = Me.chkSyslogSummary.Checked
      Me.lblSummaryFailMsg.Enabled = SummaryOn
      Me.txtSummaryFailMsg.Enabled = SummaryOn
      Me.lblSummaryPassMsg.Enabled = SummaryOn
      Me.txtSummaryPassMsg.Enabled = SummaryOn

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

#End Region

End Class
