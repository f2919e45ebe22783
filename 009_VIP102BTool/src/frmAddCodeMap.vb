' Dialog that builds one dial-code mapping (a dbCodeMap) from one of four styles: a manual I/O
' relay, a device-defined code, a hybrid CPU feature on a serial-card box, or a virtual relay on a
' box. The caller sets EntryMode, the Allow flags and optionally MappedItem, and on a valid OK the
' new mapping is placed in MappedItem. During Load the form picks initial values either from the
' existing MappedItem or from the values last accepted in the same EntryMode. The fill routines
' and selection-change handlers apply those values only while m_FormLoading is set. Device choices
' come from dbAccess and are cached per selected box, and shared fields carry the last accepted
' values across form instances until a dialog closes without OK.
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports Nortavio.Common

Friend Class frmAddCodeMap

    ''' <summary>
    ''' Marks the "Manual" entry appended to the hybrid and virtual device lists; it travels through
    ''' the lists and m_LastMacNum, but cmdOK_Click never copies it into the mapping's MacNum.
    ''' </summary>
    Private Const MANUAL_MAC As String = "MANUAL"

    ''' <summary>
    ''' True only from the start of Load until its Finally; CanUseInitParams depends on it, so
    ''' initial values are applied only while loading and never overwrite choices the user makes
    ''' afterwards.
    ''' </summary>
    Private m_FormLoading As Boolean = False
    ''' <summary>
    ''' Snapshot of the values to preselect; ItemValue is zero-based like dbCodeMap.Index, so relay
    ''' 3 is held as 2 and shown again as 3.
    ''' </summary>
    Private Class MapParams
        Public Property ItemStyle() As DeviceEnums.CodeMapStyles = DeviceEnums.CodeMapStyles.Unknown
        Public Property ItemFormat() As DeviceEnums.CodeMapFormats = DeviceEnums.CodeMapFormats.Unknown
        Public Property MacNum() As String = ""
        Public Property DialCode() As String = ""
        Public Property ItemValue() As Integer = 0
    End Class
    ''' <summary>
    ''' Chosen once in Load; Nothing means every list falls back to its own default selection.
    ''' </summary>
    Private m_InitParams As MapParams = Nothing

    ' caching to prevent DB access during SelectedItemChanged events
    Private m_DevType As Integer = -1
    ''' <summary>
    ''' Nothing when no real device is selected or its query failed; FillHybridCodeList then adds no
    ''' channel entries.
    ''' </summary>
    Private m_CardList As List(Of Integer) = Nothing
    ''' <summary>
    ''' Nothing when no device is selected or the query failed; the system-follow code list then
    ''' stays empty.
    ''' </summary>
    Private m_HybridProps As dbHybridProps = Nothing
    Private m_Channels As List(Of dbChannel) = Nothing
    ''' <summary>
    ''' Upper bound for virtual relay numbers in cmdOK_Click, set by FillVirtualItemList from the
    ''' selected box or the model maximum for Manual; at zero no virtual relay number can validate.
    ''' </summary>
    Private m_NumVirtRelays As Integer = 0

    ''' <summary>
    ''' Attached as the ItemTag of channel entries in cboHybridCode so cmdOK_Click can copy the
    ''' channel description and channel number (SubIndex) into the new mapping.
    ''' </summary>
    Private Class ItemDetails
        Public Property Description() As String = ""
        Public Property SubIndex() As Integer = -1
    End Class


    ''' <summary>
    ''' Both input and output: read in Load to seed the controls when its DialCode is not blank, and
    ''' replaced by a new dbCodeMap only when OK passes validation.
    ''' </summary>
    Public Property MappedItem() As dbCodeMap = Nothing
    ''' <summary>
    ''' These decide which styles FillStyleList offers; Load can clear AllowHybrid and AllowVirtual,
    ''' and can force either back on so an existing hybrid or virtual mapping can still be edited.
    ''' </summary>
    Public Property AllowHybrid() As Boolean = False
    Public Property AllowServer() As Boolean = False
    Public Property AllowVirtual() As Boolean = False
    ''' <summary>
    ''' Chooses the label and title text and which hybrid items are offered, and must equal
    ''' m_LastMode for the last accepted values to be reused.
    ''' </summary>
    Public Property EntryMode() As DeviceEnums.CodeMapModes = DeviceEnums.CodeMapModes.Unknown

    ''' <summary>
    ''' Shared, so these survive between dialog instances; cmdOK_Click writes them on a valid OK and
    ''' FormClosing resets them for any other result.
    ''' </summary>
    Private Shared m_LastMode As DeviceEnums.CodeMapModes = DeviceEnums.CodeMapModes.Unknown
    Private Shared m_LastStyle As DeviceEnums.CodeMapStyles = DeviceEnums.CodeMapStyles.Unknown
    Private Shared m_LastMacNum As String = ""
    Private Shared m_LastMappedCode As String = ""
    Private Shared m_LastMappedValue As Integer = 0
    Private Shared m_LastMappedFormat As DeviceEnums.CodeMapFormats = DeviceEnums.CodeMapFormats.Unknown


    ''' <summary>
    ''' Order matters: titles and field limits first, then the Allow flags are narrowed, then
    ''' m_InitParams is chosen, and only then is the style list filled, because filling reads both
    ''' the flags and the initial values.
    ''' </summary>
    Private Sub frmAddCodeMap_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Dim HasDevToMap As Boolean
        Try
            m_FormLoading = True
            Me.Cursor = Cursors.WaitCursor
            Me.Icon = My.Resources.BoxGray

            Select Case EntryMode
                Case DeviceEnums.CodeMapModes.ControlItem
                    lblHybridItem.Text = "Control Item:"
                    ' The title is the label text without its colon, for example "Control Item:"
                    ' gives "Control Item".
                    Me.Text = Replace(lblHybridItem.Text, ":", "")

                Case DeviceEnums.CodeMapModes.FollowItem
                    lblHybridItem.Text = "Follow Item:"
                    Me.Text = Replace(lblHybridItem.Text, ":", "")

                Case Else
                    lblHybridItem.Text = "Item:"
                    Me.Text = "Configure Item"
            End Select

            ' set control sizes
            txtManualCode.MaxLength = CURRENT_CODE_LENGTH
            txtHybridCode.MaxLength = CURRENT_CODE_LENGTH
            txtVirtCode.MaxLength = CURRENT_CODE_LENGTH
            ' Len(CStr(8)) is 1, so one digit is allowed, which matches the relay range 1 to 8
            ' checked in cmdOK_Click.
            txtManualItem.MaxLength = Len(CStr(8))

            ' determine what hybrid devices can be configured for this unit/condition
            If (Not DEVINFO.VCSHybridAllowed()) AndAlso (Not dbAccess.Boxes_ExistForDevCondition(DeviceEnums.DevConditionTypes.HasSerialCards)) Then
                ' Only when the unit has no hybrid support and no box has serial cards are both
                ' device-based styles turned off, whatever the caller set.
                AllowHybrid = False
                AllowVirtual = False
            End If

            ' determine mode
            HasDevToMap = False
            ' A mapping counts as existing only when MappedItem is set and its DialCode is not
            ' blank; otherwise the form starts from the last accepted values, if any qualify.
            If (MappedItem IsNot Nothing) Then
                If (Not String.IsNullOrWhiteSpace(MappedItem.DialCode)) Then
                    HasDevToMap = True
                End If
            End If

            If HasDevToMap Then
                m_InitParams = GetCurrentInitParams()
            Else
                m_InitParams = GetLastInitParams()
            End If

            If (m_InitParams IsNot Nothing) Then
                ' An existing hybrid mapping re-enables its style so it can be shown; last-used
                ' hybrid values are discarded when the style is not allowed, because FillStyleList
                ' would not offer it.
                If (m_InitParams.ItemStyle = DeviceEnums.CodeMapStyles.HybridFunc) Then
                    If HasDevToMap Then
                        AllowHybrid = True
                    ElseIf (Not AllowHybrid) Then
                        ' won't be able to use last params
                        m_InitParams = Nothing
                    End If
                End If
            End If

            If m_InitParams IsNot Nothing Then
                ' Same rule for virtual relays: an existing mapping forces the style on, while
                ' stale last values are discarded when it is off.
                If (m_InitParams.ItemStyle = DeviceEnums.CodeMapStyles.VirtRelay) Then
                    If HasDevToMap Then
                        AllowVirtual = True
                    ElseIf (Not AllowVirtual) Then
                        ' won't be able to use last params
                        m_InitParams = Nothing
                    End If
                End If
            End If


            ' fill allowed styles list
            FillStyleList()

        Catch ex As Exception
            ' Errors are only traced, so the form still opens with whatever lists were filled
            ' before the failure.
            Trace.WriteLine(ex.ToString())
        Finally
            Me.Cursor = Cursors.Default
            ' Cleared in Finally so initial values stop applying even when loading threw part way.
            m_FormLoading = False
        End Try
    End Sub
    ''' <summary>
    ''' Every result other than OK resets the shared values, so an abandoned dialog leaves nothing
    ''' to restore on the next open.
    ''' </summary>
    Private Sub frmAddCodeMap_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            ' clear last used values if cancelled otherwise will keep restoring on re-opens
            If (Me.DialogResult <> Windows.Forms.DialogResult.OK) Then
                m_LastMode = DeviceEnums.CodeMapModes.Unknown
                m_LastStyle = DeviceEnums.CodeMapStyles.Unknown
                m_LastMacNum = ""
                m_LastMappedCode = ""
                m_LastMappedValue = 0
                m_LastMappedFormat = DeviceEnums.CodeMapFormats.Unknown
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    Private Sub cmdCancel_Click(sender As Object, e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' When the form is shown with ShowDialog, setting DialogResult closes it, and
            ' FormClosing then clears the last values.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Gathers code, item and device from the panel of the selected style, checks the code and item
    ''' number, then builds the mapping and records it as the last values; invalid input shows a
    ''' message and the dialog stays open.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As System.EventArgs) Handles cmdOK.Click
        Try
            Dim ErrMsg As String
            Dim strMacNum As String = ""
            Dim strControlCode As String = ""
            Dim strControlItem As String = ""
            Dim strItemDescr As String = ""
            Dim HasValidItemCode As Boolean
            Dim HasValidItemNumber As Boolean
            Dim IntNum As Integer = 0
            Dim BoolVal As Boolean
            Dim ItemStyle As DeviceEnums.CodeMapStyles

            Dim strBoxName As String = ""
            Dim ItemFormat As DeviceEnums.CodeMapFormats
            Dim Details As ItemDetails
            Dim NewItem As dbCodeMap
            Dim SubIndex As Integer = -1

            ' No selection leaves Unknown, which matches no case below, so the empty code fails
            ' the code check.
            If (cboStyle.SelectedItem Is Nothing) Then
                ItemStyle = DeviceEnums.CodeMapStyles.Unknown
            Else
                ItemStyle = CType(DirectCast(cboStyle.SelectedItem, clsItemForList).ItemVal, DeviceEnums.CodeMapStyles)
            End If


            Select Case ItemStyle
                Case DeviceEnums.CodeMapStyles.Relay
                    ' manual relays
                    BoolVal = True
                    strControlCode = Trim(txtManualCode.Text)
                    strControlItem = Trim(txtManualItem.Text)
                    ItemFormat = DeviceEnums.CodeMapFormats.Relay
                Case DeviceEnums.CodeMapStyles.Device
                    BoolVal = True
                    strControlCode = Trim(txtManualCode.Text)
                    ' Device style has no item number; "0" passes the Case Else check and stores
                    ' Index 0.
                    strControlItem = "0"
                    ItemFormat = DeviceEnums.CodeMapFormats.Device

                Case DeviceEnums.CodeMapStyles.HybridFunc
                    ' hybrid units
                    If cboHybridDevice.SelectedItem IsNot Nothing Then
                        strMacNum = DirectCast(cboHybridDevice.SelectedItem, clsItemForStrList).ItemVal
                        strBoxName = DirectCast(cboHybridDevice.SelectedItem, clsItemForStrList).ItemTag
                    End If
                    If cboHybridItem.SelectedItem IsNot Nothing Then
                        ' For hybrid items the list value becomes the mapping's Index and its tag
                        ' the format, for example "Group Page" in follow mode gives Index 3 with
                        ' HybridStnFollow.
                        strControlItem = DirectCast(cboHybridItem.SelectedItem, clsItemForList).ItemVal
                        ItemFormat = CType(DirectCast(cboHybridItem.SelectedItem, clsItemForList).ItemTag, DeviceEnums.CodeMapFormats)
                    End If

                    ' The Manual device takes the typed code with no description or channel, so
                    ' SubIndex stays -1.
                    If strMacNum = MANUAL_MAC Then
                        BoolVal = True
                        strControlCode = Trim(txtHybridCode.Text)

                    ElseIf cboHybridCode.SelectedItem IsNot Nothing Then
                        ' Only channel entries carry ItemDetails; the system access entry has no
                        ' tag, so its description stays blank and SubIndex stays -1.
                        With DirectCast(cboHybridCode.SelectedItem, clsItemForStrList)
                            strControlCode = .ItemVal
                            If (.ItemTag IsNot Nothing) Then
                                Details = DirectCast(.ItemTag, ItemDetails)
                                strItemDescr = Details.Description
                                SubIndex = Details.SubIndex
                            End If
                        End With
                    End If

                Case DeviceEnums.CodeMapStyles.VirtRelay
                    ' virtual relays
                    ItemFormat = DeviceEnums.CodeMapFormats.VirtRelay

                    If cboVirtDevice.SelectedItem IsNot Nothing Then
                        strMacNum = DirectCast(cboVirtDevice.SelectedItem, clsItemForStrList).ItemVal
                        strBoxName = DirectCast(cboVirtDevice.SelectedItem, clsItemForStrList).ItemTag
                    End If
                    If (strMacNum = MANUAL_MAC) Then
                        BoolVal = True
                        strControlCode = Trim(txtVirtCode.Text)
                        strControlItem = Trim(txtVirtItem.Text)

                    Else
                        If (cboVirtCode.SelectedItem IsNot Nothing) Then
                            strControlCode = DirectCast(cboVirtCode.SelectedItem, clsItemForStrList).ItemVal
                        End If
                        If (cboVirtItem.SelectedItem IsNot Nothing) Then
                            strItemDescr = DirectCast(cboVirtItem.SelectedItem, dbVirtRelay).Description
                            ' The list holds zero-based relay numbers, so one is added to match
                            ' the one-based manual entry and validation subtracts it again:
                            ' RelayNum 0 becomes "1" and is stored as Index 0.
                            strControlItem = CStr(DirectCast(cboVirtItem.SelectedItem, dbVirtRelay).RelayNum + 1)
                        End If
                    End If
            End Select

            ' validate entries        
            If strControlCode.Length = CURRENT_CODE_LENGTH AndAlso AllDigits(strControlCode) Then
                HasValidItemCode = True
            End If

            ' The item number is examined only after the code has exactly CURRENT_CODE_LENGTH
            ' characters, all digits; blank, short or long codes stop here.
            If Not HasValidItemCode Then
                ErrMsg = "A " & CURRENT_CODE_LENGTH & " digit dial code is required for this entry."
                MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")

            Else
                HasValidItemNumber = False
                ' Blank or non-digit item text fails; digits are converted and range-checked per
                ' format, while hybrid and device formats accept any all-digit value.
                If Not String.IsNullOrWhiteSpace(strControlItem) AndAlso AllDigits(strControlItem) Then
                    IntNum = CInt(strControlItem)
                    Select Case ItemFormat
                        Case DeviceEnums.CodeMapFormats.Relay
                            ' One-based entry stored zero-based: "3" gives Index 2, while "0" or
                            ' "9" fail.
                            If (IntNum >= 1 And IntNum <= 8) Then
                                HasValidItemNumber = True
                                IntNum -= 1
                            End If
                        Case DeviceEnums.CodeMapFormats.VirtRelay
                            ' Bounded by m_NumVirtRelays, for example with 8 relays "8" is stored
                            ' as 7 and "9" fails.
                            If (IntNum >= 1 And IntNum <= m_NumVirtRelays) Then
                                HasValidItemNumber = True
                                IntNum -= 1
                            End If
                        Case Else
                            HasValidItemNumber = True
                    End Select
                End If

                If Not HasValidItemNumber Then
                    Select Case ItemFormat
                        Case DeviceEnums.CodeMapFormats.Relay
                            ErrMsg = "A valid relay number (" & "1 - " & 8 & ") is required for this entry."
                        Case DeviceEnums.CodeMapFormats.VirtRelay
                            ErrMsg = "A valid relay number (" & "1 - " & m_NumVirtRelays & ") is required for this entry."
                        Case Else
                            ErrMsg = "A valid item is required for this entry."
                    End Select
                    MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")

                Else
                    NewItem = New dbCodeMap
                    NewItem.DialCode = strControlCode
                    NewItem.Index = IntNum
                    NewItem.MapFormat = ItemFormat
                    NewItem.IsMissing = BoolVal
                    NewItem.Description = strItemDescr
                    NewItem.SubIndex = SubIndex
                    ' Relay and Device leave strMacNum empty, so they get a blank MacNum and
                    ' BoxName; only the Manual marker is kept out of the mapping.
                    If (strMacNum <> MANUAL_MAC) Then
                        ' set mac only for supported items
                        NewItem.MacNum = strMacNum
                        NewItem.BoxName = strBoxName
                    End If

                    MappedItem = NewItem
                    ' GetLastInitParams reads these on the next open in the same EntryMode;
                    ' m_LastMacNum may hold MANUAL_MAC, which that function accepts as is.
                    m_LastMode = Me.EntryMode
                    m_LastStyle = ItemStyle
                    m_LastMacNum = strMacNum
                    m_LastMappedCode = strControlCode
                    m_LastMappedValue = IntNum
                    m_LastMappedFormat = ItemFormat
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' No selection is treated as Manual; the cache must be refreshed before FillHybridCodeList,
    ''' which reads only the cached values for the new device.
    ''' </summary>
    Private Sub cboHybridDevice_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboHybridDevice.SelectedIndexChanged
        Try
            Dim strMacNum As String

            If (cboHybridDevice.SelectedItem Is Nothing) Then
                strMacNum = MANUAL_MAC
            Else
                strMacNum = DirectCast(cboHybridDevice.SelectedItem, clsItemForStrList).ItemVal
            End If

            CacheHybridValues(strMacNum)
            SetupForHybridDevice(strMacNum)
            FillHybridCodeList()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' The code list depends on the selected item's format and value, so it is rebuilt on each
    ''' change; the current code is reselected if it is still listed.
    ''' </summary>
    Private Sub cboHybridItem_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboHybridItem.SelectedIndexChanged
        Try
            FillHybridCodeList()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Shows the panel for the chosen style; while loading, the manual panel takes its values
    ''' straight from m_InitParams, while hybrid and virtual panels get theirs through their fill
    ''' routines.
    ''' </summary>
    Private Sub cboStyle_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboStyle.SelectedIndexChanged
        Try
            Dim ItemStyle As DeviceEnums.CodeMapStyles

            If (cboStyle.SelectedItem Is Nothing) Then
                ItemStyle = DeviceEnums.CodeMapStyles.Unknown
            Else
                ItemStyle = CType(DirectCast(cboStyle.SelectedItem, clsItemForList).ItemVal, DeviceEnums.CodeMapStyles)
            End If

            Select Case ItemStyle
                Case DeviceEnums.CodeMapStyles.Relay
                    PanelHybrid.Visible = False
                    PanelManual.Visible = True
                    PanelVirtual.Visible = False
                    lblManualItem.Visible = True
                    txtManualItem.Visible = True
                    If (CanUseInitParams()) Then
                        txtManualCode.Text = m_InitParams.DialCode
                        ' ItemValue is zero-based, so a stored Index 2 is shown as relay 3.
                        txtManualItem.Text = CStr(m_InitParams.ItemValue + 1)
                    End If
                Case DeviceEnums.CodeMapStyles.Device
                    PanelHybrid.Visible = False
                    PanelManual.Visible = True
                    PanelVirtual.Visible = False
                    lblManualItem.Visible = False
                    txtManualItem.Visible = False
                    If (CanUseInitParams()) Then
                        txtManualCode.Text = m_InitParams.DialCode
                    End If

                Case DeviceEnums.CodeMapStyles.HybridFunc
                    ' Lists are filled only on first display, so switching styles back and forth
                    ' keeps earlier selections without new queries. The device list is filled
                    ' before the item list, so a code list built during the device fill finds no
                    ' item, stays empty, and is rebuilt when the item selection changes.
                    If cboHybridDevice.Items.Count = 0 Then
                        FillHybridDeviceList()
                    End If
                    If cboHybridItem.Items.Count = 0 Then
                        FillHybridItemList()
                    End If
                    PanelHybrid.Visible = True
                    PanelManual.Visible = False
                    PanelVirtual.Visible = False
                    lblManualItem.Visible = False
                    txtManualItem.Visible = False

                Case DeviceEnums.CodeMapStyles.VirtRelay
                    ' Only the device list is filled here; the device selection handler fills the
                    ' code and item lists for the chosen box.
                    If cboVirtDevice.Items.Count = 0 Then
                        FillVirtualDeviceList()
                    End If
                    PanelHybrid.Visible = False
                    PanelManual.Visible = False
                    PanelVirtual.Visible = True
                    lblManualItem.Visible = False
                    txtManualItem.Visible = False

                Case Else
                    PanelHybrid.Visible = False
                    PanelManual.Visible = False
                    PanelVirtual.Visible = False
                    lblManualItem.Visible = True
                    txtManualItem.Visible = True
            End Select

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Visibility first, then the code and item lists for the box; FillVirtualItemList also sets
    ''' m_NumVirtRelays, which cmdOK_Click uses to bound the relay number.
    ''' </summary>
    Private Sub cboVirtDevice_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboVirtDevice.SelectedIndexChanged
        Try
            Dim strMacNum As String

            If cboVirtDevice.SelectedItem Is Nothing Then
                strMacNum = MANUAL_MAC
            Else
                strMacNum = DirectCast(cboVirtDevice.SelectedItem, clsItemForStrList).ItemVal
            End If

            SetupForVirtualDevice(strMacNum)
            FillVirtualCodeList(strMacNum)
            FillVirtualItemList(strMacNum)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Shared by all five numeric text boxes; a zero KeyAscii after Allow_Digits_Only means the key
    ''' is rejected, and an exception rejects the key as well.
    ''' </summary>
    Private Sub TextBoxKeyPress(eventSender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtVirtItem.KeyPress, txtVirtCode.KeyPress, txtManualItem.KeyPress, txtManualCode.KeyPress, txtHybridCode.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_Digits_Only(KeyAscii)
            If (KeyAscii = 0) Then e.Handled = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' Every cached value is cleared first so nothing from the previous device remains, and Manual
    ''' or blank leaves them empty. A negative device type stops further loading; otherwise all
    ''' three queries run even if an earlier one fails, each failure nulls only its own value and
    ''' makes the result False.
    ''' </summary>
    Private Function CacheHybridValues(MacNum As String) As Boolean
        Try
            Dim Retval As Boolean = True

            m_DevType = -1
            m_CardList = Nothing
            m_Channels = Nothing
            m_HybridProps = Nothing

            If (MacNum <> MANUAL_MAC) AndAlso (Not String.IsNullOrEmpty(MacNum)) Then
                m_DevType = dbAccess.Boxes_GetDeviceType(MacNum)
                If m_DevType < 0 Then
                    Retval = False
                ElseIf AllowHybrid Then
                    If (Not dbAccess.SerialCards_GetConfig(MacNum, m_DevType, m_CardList)) Then
                        Retval = False
                        m_CardList = Nothing
                    End If
                    If (Not dbAccess.HybridProps_GetItem(MacNum, m_HybridProps)) Then
                        Retval = False
                        m_HybridProps = Nothing
                    End If
                    If (Not dbAccess.Channels_GetAll(MacNum, m_Channels)) Then
                        Retval = False
                        m_Channels = Nothing
                    End If
                End If
            End If

            Return Retval

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function
    ''' <summary>
    ''' True only while Load runs and initial values exist; the fill routines and the style handler
    ''' read m_InitParams only behind this check.
    ''' </summary>
    Private Function CanUseInitParams() As Boolean
        ' during Form Load time, populate entry fields from existing config code
        If m_FormLoading And (m_InitParams IsNot Nothing) Then
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Rebuilds the hybrid code list for the cached device and the selected hybrid item: station
    ''' formats list qualifying channels, while system follow lists the single access code.
    ''' </summary>
    Private Function FillHybridCodeList() As Boolean
        Dim Retval As Boolean = True
        Dim strDialCode As String
        Dim strPortDescr As String
        Dim strItemDescr As String
        Dim strFullDescr As String
        Dim intItemNum As Integer
        Dim idxListItem As Integer
        Dim idxToSelect As Integer = -1
        Dim HasValidItem As Boolean
        Dim CurDialCode As String
        Dim ItemNum As Integer
        Dim ItemFormat As DeviceEnums.CodeMapFormats
        Dim Details As ItemDetails

        Try
            ' Read before Clear so the same code can be reselected after the rebuild.
            If (cboHybridCode.SelectedItem Is Nothing) Then
                CurDialCode = ""
            Else
                CurDialCode = DirectCast(cboHybridCode.SelectedItem, clsItemForStrList).ItemVal
            End If

            cboHybridCode.BeginUpdate()
            cboHybridCode.Items.Clear()

            If AllowHybrid Then
                If (cboHybridItem.SelectedItem Is Nothing) Then
                    ItemNum = -1
                    ItemFormat = DeviceEnums.CodeMapFormats.Unknown
                Else
                    ItemNum = CInt(DirectCast(cboHybridItem.SelectedItem, clsItemForList).ItemVal)
                    ItemFormat = CType(DirectCast(cboHybridItem.SelectedItem, clsItemForList).ItemTag, DeviceEnums.CodeMapFormats)
                End If

                Select Case ItemFormat
                    Case DeviceEnums.CodeMapFormats.HybridStnCtrl, DeviceEnums.CodeMapFormats.HybridStnFollow
                        ' Requires a valid device type and non-empty card and channel lists;
                        ' otherwise no channel entries appear.
                        If DEVINFO.IsValidDevice(m_DevType) AndAlso (m_CardList IsNot Nothing) And (m_Channels IsNot Nothing) Then
                            If (m_CardList.Count > 0) And (m_Channels.Count > 0) Then
                                For Each Item In m_Channels
                                    HasValidItem = False
                                    strFullDescr = String.Empty

                                    strDialCode = Item.DialCode
                                    ' Channels without a dial code are skipped, because a mapping
                                    ' needs a code to dial.
                                    If strDialCode.Length > 0 Then
                                        intItemNum = Item.Channel
                                        strItemDescr = Item.Description
                                        ' A channel is offered only if its card has a station, and
                                        ' it also needs an input except in follow mode with item
                                        ' 3, which FillHybridItemList labels "Group Page" for the
                                        ' station-follow format.
                                        If DEVINFO(m_DevType).CardInfo.HasStation(intItemNum, m_CardList) Then
                                            If DEVINFO(m_DevType).CardInfo.HasInput(intItemNum, m_CardList) Then
                                                ' use as normal
                                                HasValidItem = True
                                            ElseIf (Me.EntryMode = DeviceEnums.CodeMapModes.FollowItem) And (ItemNum = 3) Then
                                                ' allow, cards default to input = 0 so special case for input follow
                                                ' output followers only identified by having a station
                                                ' mode NONE stations will not be followed
                                                HasValidItem = True
                                            End If

                                            ' build string for display
                                            If HasValidItem Then
                                                strPortDescr = DEVINFO.GetPortIndexString(m_DevType, intItemNum, -1)
                                                ' Display text of the form "code - Channel port - (
                                                ' description )", with the description part left out
                                                ' when blank.
                                                strFullDescr = strDialCode & " - Channel " & strPortDescr
                                                If strItemDescr.Length > 0 Then strFullDescr &= " - ( " & strItemDescr & " )"
                                            End If
                                        End If

                                        If HasValidItem AndAlso (strDialCode.Length > 0) And (strFullDescr.Length > 0) Then
                                            Details = New ItemDetails
                                            Details.SubIndex = intItemNum
                                            Details.Description = strItemDescr
                                            idxListItem = cboHybridCode.Items.Add(New clsItemForStrList(strDialCode, strFullDescr, Details))

                                            ' Priority: the previously selected code wins, even
                                            ' over an earlier pick; otherwise the first entry when
                                            ' not loading, or while loading the entry matching the
                                            ' initial code. Example: codes A, B, C with B selected
                                            ' before: A is picked first, then B replaces it.
                                            If (strDialCode = CurDialCode) Then
                                                idxToSelect = idxListItem
                                            ElseIf (idxToSelect < 0) Then
                                                If (Not CanUseInitParams()) Then
                                                    idxToSelect = idxListItem
                                                ElseIf (strDialCode = m_InitParams.DialCode) Then
                                                    idxToSelect = idxListItem
                                                End If
                                            End If
                                        End If
                                    End If
                                Next Item
                            End If
                        End If

                    Case DeviceEnums.CodeMapFormats.HybridSysFollow
                        If m_HybridProps IsNot Nothing Then
                            ' System follow offers the one access dial code from the cached hybrid
                            ' properties; while loading it is selected only if it equals the
                            ' initial code.
                            strDialCode = m_HybridProps.AccessDialCode
                            If strDialCode.Length > 0 Then
                                strFullDescr = strDialCode & " - System Access Code"
                                idxListItem = cboHybridCode.Items.Add(New clsItemForStrList(strDialCode, strFullDescr))

                                If strDialCode = CurDialCode Then
                                    idxToSelect = idxListItem
                                ElseIf (Not CanUseInitParams()) Then
                                    idxToSelect = idxListItem
                                ElseIf (m_InitParams.DialCode = strDialCode) Then
                                    idxToSelect = idxListItem
                                End If
                            End If
                        End If
                End Select
            End If

            Return Retval

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        Finally
            ' Runs even after an exception, so the combo always leaves BeginUpdate; idxToSelect
            ' stays -1 when nothing matched.
            cboHybridCode.EndUpdate()
            SelectComboIndex(cboHybridCode, idxToSelect)
        End Try
    End Function
    ''' <summary>
    ''' Lists boxes in scan state 4 that meet the serial-card condition, then appends Manual; the
    ''' first box is the default unless loading, when the box with the initial MacNum is chosen,
    ''' falling back to Manual.
    ''' </summary>
    Private Function FillHybridDeviceList() As Boolean
        Dim Retval As Boolean = True
        Dim idxToSelect As Integer = -1
        Dim intCnt As Integer
        Dim strMacNum As String
        Dim strBoxName As String
        Dim strDispName As String
        Dim DataList As List(Of dbBox) = Nothing

        Try
            cboHybridDevice.BeginUpdate()
            cboHybridDevice.Items.Clear()

            If AllowHybrid Then
                Dim BCond As New BoxConditions
                BCond.UseScanState = True
                BCond.ScanState = 4
                BCond.DevCondition = DeviceEnums.DevConditionTypes.HasSerialCards

                If Not dbAccess.Boxes_GetAll(DataList, BCond) Then
                    Retval = False

                ElseIf (DataList IsNot Nothing) AndAlso (DataList.Count > 0) Then
                    For Each Item In DataList
                        strMacNum = Item.MacNum
                        strBoxName = Item.BoxName
                        ' A blank box name shows the MacNum instead; the real BoxName, possibly
                        ' blank, travels as the tag for cmdOK_Click.
                        If String.IsNullOrWhiteSpace(strBoxName) Then
                            strDispName = strMacNum
                        Else
                            strDispName = strBoxName
                        End If

                        intCnt = cboHybridDevice.Items.Add(New clsItemForStrList(strMacNum, strDispName, strBoxName))

                        If (idxToSelect < 0) Then
                            If Not CanUseInitParams() Then
                                idxToSelect = intCnt
                            ElseIf (strMacNum = m_InitParams.MacNum) Then
                                idxToSelect = intCnt
                            End If
                        End If
                    Next Item
                End If
            End If

            Return Retval

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        Finally
            ' always add manual entry
            intCnt = cboHybridDevice.Items.Add(New clsItemForStrList(MANUAL_MAC, "Manual", ""))
            cboHybridDevice.EndUpdate()
            ' Manual is added in Finally, so it exists even when hybrid is off or the query
            ' failed; it becomes the selection when no box was chosen, and while loading its text
            ' box gets the initial code, so a hybrid mapping with a blank MacNum reopens as Manual
            ' with its code filled in.
            If (idxToSelect < 0) Then
                idxToSelect = intCnt
                If CanUseInitParams() Then
                    txtHybridCode.Text = m_InitParams.DialCode
                End If
            End If

            SelectComboIndex(cboHybridDevice, idxToSelect)
        End Try
    End Function
    ''' <summary>
    ''' Offers hybrid items by EntryMode: one control item, or six system-follow and five
    ''' station-follow items; any other mode gets an empty list and no selection.
    ''' </summary>
    Private Function FillHybridItemList() As Boolean
        Dim idxToSelect As Integer = -1
        Dim strDescr As String
        Dim Format As DeviceEnums.CodeMapFormats

        Try
            cboHybridItem.BeginUpdate()
            cboHybridItem.Items.Clear()

            If AllowHybrid Then
                ' add new values
                Select Case EntryMode
                    Case DeviceEnums.CodeMapModes.ControlItem
                        strDescr = "Handsfree Session"
                        Format = DeviceEnums.CodeMapFormats.HybridStnCtrl
                        cboHybridItem.Items.Add(New clsItemForList(0, strDescr, Format))

                    Case DeviceEnums.CodeMapModes.FollowItem
                        strDescr = "CPU Relay 1"
                        Format = DeviceEnums.CodeMapFormats.HybridSysFollow
                        cboHybridItem.Items.Add(New clsItemForList(0, strDescr, Format))
                        strDescr = "CPU Relay 2"
                        Format = DeviceEnums.CodeMapFormats.HybridSysFollow
                        cboHybridItem.Items.Add(New clsItemForList(1, strDescr, Format))
                        strDescr = "CPU Relay 3"
                        Format = DeviceEnums.CodeMapFormats.HybridSysFollow
                        cboHybridItem.Items.Add(New clsItemForList(2, strDescr, Format))
                        strDescr = "CPU Relay 4"
                        Format = DeviceEnums.CodeMapFormats.HybridSysFollow
                        cboHybridItem.Items.Add(New clsItemForList(3, strDescr, Format))
                        strDescr = "Mic Input"
                        Format = DeviceEnums.CodeMapFormats.HybridSysFollow
                        cboHybridItem.Items.Add(New clsItemForList(4, strDescr, Format))
                        strDescr = "Stealth Mode"
                        Format = DeviceEnums.CodeMapFormats.HybridSysFollow
                        cboHybridItem.Items.Add(New clsItemForList(5, strDescr, Format))

                        strDescr = "Call Button Press"
                        Format = DeviceEnums.CodeMapFormats.HybridStnFollow
                        ' Values repeat between the two formats, for instance 4 is "Mic Input" for
                        ' system follow and "Call Button Press" for station follow, so format and
                        ' value together identify an item.
                        cboHybridItem.Items.Add(New clsItemForList(4, strDescr, Format))
                        strDescr = "Handsfree / Group Page"
                        Format = DeviceEnums.CodeMapFormats.HybridStnFollow
                        cboHybridItem.Items.Add(New clsItemForList(1, strDescr, Format))
                        strDescr = "Handsfree Session"
                        Format = DeviceEnums.CodeMapFormats.HybridStnFollow
                        cboHybridItem.Items.Add(New clsItemForList(2, strDescr, Format))
                        strDescr = "Group Page"
                        Format = DeviceEnums.CodeMapFormats.HybridStnFollow
                        cboHybridItem.Items.Add(New clsItemForList(3, strDescr, Format))
                        strDescr = "Switch Control Item"
                        Format = DeviceEnums.CodeMapFormats.HybridStnFollow
                        cboHybridItem.Items.Add(New clsItemForList(0, strDescr, Format))
                End Select


                ' determine which to default select
                If (cboHybridItem.Items.Count > 0) Then
                    ' Without initial values the first entry is chosen; while loading only the
                    ' entry whose format and value both match is chosen, else none.
                    If Not CanUseInitParams() Then
                        idxToSelect = 0
                    Else
                        For idxIconItem = 0 To cboHybridItem.Items.Count - 1
                            If (CType(DirectCast(cboHybridItem.Items(idxIconItem), clsItemForList).ItemTag, DeviceEnums.CodeMapFormats) = m_InitParams.ItemFormat) Then
                                If (DirectCast(cboHybridItem.Items(idxIconItem), clsItemForList).ItemVal = m_InitParams.ItemValue) Then
                                    idxToSelect = idxIconItem
                                    Exit For
                                End If
                            End If
                        Next idxIconItem
                    End If
                End If
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        Finally
            cboHybridItem.EndUpdate()
            SelectComboIndex(cboHybridItem, idxToSelect)
        End Try
    End Function
    ''' <summary>
    ''' Relay is always first, so index 0 is the default and also the fallback when the initial
    ''' style is not offered; the others follow in a fixed order gated by the Allow flags.
    ''' </summary>
    Private Function FillStyleList() As Boolean
        Dim idxToSelect As Integer = 0

        Try
            cboStyle.BeginUpdate()
            cboStyle.Items.Clear()

            ' Manual    
            cboStyle.Items.Add(New clsItemForList(DeviceEnums.CodeMapStyles.Relay, "I/O Relay"))

            ' Virtual
            If AllowVirtual Then
                cboStyle.Items.Add(New clsItemForList(DeviceEnums.CodeMapStyles.VirtRelay, "Virtual Relay"))
            End If

            ' Server Defined
            If AllowServer Then
                ' AllowServer is the only gate for Device style, and Load never changes it.
                cboStyle.Items.Add(New clsItemForList(DeviceEnums.CodeMapStyles.Device, "Device Defined"))
            End If

            ' Hybrid
            If AllowHybrid Then
                cboStyle.Items.Add(New clsItemForList(DeviceEnums.CodeMapStyles.HybridFunc, "CPU Feature"))
            End If

            ' determine which to default select
            If CanUseInitParams() Then
                For idxIconItem = 0 To cboStyle.Items.Count - 1
                    If (CType(DirectCast(cboStyle.Items(idxIconItem), clsItemForList).ItemVal, DeviceEnums.CodeMapStyles) = m_InitParams.ItemStyle) Then
                        idxToSelect = idxIconItem
                        Exit For
                    End If
                Next idxIconItem
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        Finally
            cboStyle.EndUpdate()
            SelectComboIndex(cboStyle, idxToSelect)
        End Try
    End Function
    ''' <summary>
    ''' A box has one virtual relay dial code, listed when not blank; Manual or a blank MacNum
    ''' leaves the list empty because the code is typed instead.
    ''' </summary>
    Private Function FillVirtualCodeList(MacNum As String) As Boolean
        Dim RetVal As Boolean = True
        Dim CodeItem As dbVirtCode = Nothing
        Dim idxListItem As Integer
        Dim idxToSelect As Integer = -1
        Dim strDialCode As String
        Dim strDescr As String

        Try
            cboVirtCode.BeginUpdate()
            cboVirtCode.Items.Clear()

            If AllowVirtual Then
                If (MacNum.Length > 0) And (MacNum <> MANUAL_MAC) Then
                    If (Not dbAccess.VirtCodes_GetItem(MacNum, CodeItem)) Then
                        RetVal = False

                    Else
                        ' create list
                        strDialCode = CodeItem.DialCode
                        If (strDialCode.Length > 0) Then
                            strDescr = strDialCode & " - Virtual Relay Dial Code"
                            idxListItem = cboVirtCode.Items.Add(New clsItemForStrList(strDialCode, strDescr))

                            ' Not loading selects the code; while loading it is selected only if
                            ' it equals the initial code.
                            If (Not CanUseInitParams()) Then
                                idxToSelect = idxListItem
                            ElseIf (strDialCode = m_InitParams.DialCode) Then
                                idxToSelect = idxListItem
                            End If
                        End If
                    End If
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        Finally
            cboVirtCode.EndUpdate()
            SelectComboIndex(cboVirtCode, idxToSelect)
        End Try
    End Function
    ''' <summary>
    ''' Like the hybrid device list but with every box in scan state 4 that reports at least one
    ''' virtual relay, and Manual again appended in Finally.
    ''' </summary>
    Private Function FillVirtualDeviceList() As Boolean
        Dim idxToSelect As Integer = -1
        Dim idxListItem As Integer
        Dim RetVal As Boolean = True
        Dim strMacNum As String
        Dim strBoxName As String
        Dim strDispName As String
        Dim DataList As List(Of dbBox) = Nothing

        Try
            cboVirtDevice.BeginUpdate()
            cboVirtDevice.Items.Clear()

            If AllowVirtual Then
                ' get values
                Dim BCond As New BoxConditions
                BCond.UseScanState = True
                BCond.ScanState = 4

                If Not dbAccess.Boxes_GetAll(DataList, BCond) Then
                    RetVal = False

                ElseIf (DataList IsNot Nothing) AndAlso (DataList.Count > 0) Then
                    For Each Item In DataList
                        If Item.VirtRelays > 0 Then
                            strMacNum = Item.MacNum
                            strBoxName = Item.BoxName
                            If String.IsNullOrWhiteSpace(strBoxName) Then
                                strDispName = strMacNum
                            Else
                                strDispName = strBoxName
                            End If

                            idxListItem = cboVirtDevice.Items.Add(New clsItemForStrList(strMacNum, strDispName, strBoxName))

                            ' determine which to default select
                            If (idxToSelect < 0) Then
                                If Not CanUseInitParams() Then
                                    idxToSelect = idxListItem
                                ElseIf (strMacNum = m_InitParams.MacNum) Then
                                    idxToSelect = idxListItem
                                End If
                            End If
                        End If
                    Next Item
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        Finally
            ' always add manual entry
            idxListItem = cboVirtDevice.Items.Add(New clsItemForStrList(MANUAL_MAC, "Manual", ""))
            cboVirtDevice.EndUpdate()
            If (idxToSelect < 0) Then
                idxToSelect = idxListItem
                ' Manual chosen while loading fills both text boxes, the relay shown one-based, so
                ' ItemValue 4 appears as "5".
                If CanUseInitParams() Then
                    ' use parameter for manual entry
                    txtVirtCode.Text = m_InitParams.DialCode
                    txtVirtItem.Text = CStr(m_InitParams.ItemValue + 1)
                End If
            End If

            SelectComboIndex(cboVirtDevice, idxToSelect)
        End Try
    End Function
    ''' <summary>
    ''' Lists one entry per relay number of the box and sets m_NumVirtRelays even when virtual
    ''' relays are off, because cmdOK_Click validates against it.
    ''' </summary>
    Private Function FillVirtualItemList(MacNum As String) As Boolean
        Dim RetVal As Boolean = True
        Dim idxToSelect As Integer = -1
        Dim RelayNum As Integer
        Dim idxListItem As Integer
        Dim idxCurValue As Integer
        Dim RelayData As dbVirtRelay
        Dim RelayList As Dictionary(Of Integer, dbVirtRelay) = Nothing

        Try
            RetVal = True
            idxToSelect = -1

            ' Read before Clear; it is a relay number, which equals the list index because entries
            ' are added from 0 upward.
            If (cboVirtItem.SelectedItem Is Nothing) Then
                idxCurValue = -1
            Else
                idxCurValue = DirectCast(cboVirtItem.SelectedItem, dbVirtRelay).RelayNum
            End If

            cboVirtItem.BeginUpdate()
            cboVirtItem.Items.Clear()

            If (MacNum = MANUAL_MAC) Then
                ' relay number constrained only by what the model can support
                m_NumVirtRelays = dbAccess.ModelInfo_GetMaxVirtRelays()
                txtVirtItem.MaxLength = Len(CStr(m_NumVirtRelays))
            Else
                m_NumVirtRelays = dbAccess.Boxes_GetNumVirtRelays(MacNum)
            End If

            ' get values
            If AllowVirtual Then
                If (MacNum.Length > 0) And (MacNum <> MANUAL_MAC) Then
                    If m_NumVirtRelays > 0 Then
                        If Not dbAccess.VirtRelays_GetAll(MacNum, RelayList) Then
                            RetVal = False
                        End If
                        ' A failed or empty query still lists every relay, each missing one as a
                        ' new dbVirtRelay with only MacNum and RelayNum set.
                        If RelayList Is Nothing Then
                            RelayList = New Dictionary(Of Integer, dbVirtRelay)
                        End If

                        For RelayNum = 0 To m_NumVirtRelays - 1
                            If RelayList.ContainsKey(RelayNum) Then
                                RelayData = RelayList(RelayNum)
                            Else
                                RelayData = New dbVirtRelay
                                RelayData.MacNum = MacNum
                                RelayData.RelayNum = RelayNum
                            End If

                            idxListItem = cboVirtItem.Items.Add(RelayData)
                            ' Keeps the prior relay number if still in range; otherwise the first
                            ' relay, or while loading the relay equal to ItemValue.
                            If (RelayNum = idxCurValue) Then
                                idxToSelect = idxListItem
                            ElseIf (idxToSelect < 0) Then
                                If (Not CanUseInitParams()) Then
                                    idxToSelect = idxListItem
                                ElseIf (RelayNum = m_InitParams.ItemValue) Then
                                    idxToSelect = idxListItem
                                End If
                            End If
                        Next RelayNum

                    End If
                End If
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        Finally
            cboVirtItem.EndUpdate()
            SelectComboIndex(cboVirtItem, idxToSelect)
        End Try
    End Function

    ''' <summary>
    ''' Formats bound to a particular box; only these keep a MacNum when initial values are built or
    ''' restored.
    ''' </summary>
    Private Function FormatUsesMac(FormatVal As DeviceEnums.CodeMapFormats) As Boolean
        Select Case FormatVal
            Case DeviceEnums.CodeMapFormats.HybridStnCtrl, DeviceEnums.CodeMapFormats.HybridStnFollow, DeviceEnums.CodeMapFormats.HybridSysFollow, DeviceEnums.CodeMapFormats.VirtRelay
                Return True
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Returns Nothing for a blank dial code, an Unknown format, or a format with no style. A device
    ''' format with a blank MacNum is restored as a manual entry.
    ''' </summary>
    Private Function GetCurrentInitParams() As MapParams
        ' Formats without a box get MANUAL_MAC; Index is copied unchanged as the zero-based
        ' ItemValue, and any error is traced and yields Nothing.
        Dim InitParams As MapParams = Nothing

        Try
            If (MappedItem IsNot Nothing) Then
                Dim strControlCode As String = MappedItem.DialCode
                Dim intControlItem As Integer = MappedItem.Index
                Dim ItemFormat As DeviceEnums.CodeMapFormats = MappedItem.MapFormat

                If Not String.IsNullOrWhiteSpace(strControlCode) AndAlso (ItemFormat <> DeviceEnums.CodeMapFormats.Unknown) Then
                    Dim ItemStyle As DeviceEnums.CodeMapStyles = GetStyleFromFormat(ItemFormat)
                    If (ItemStyle <> DeviceEnums.CodeMapStyles.Unknown) Then
                        Dim strMacNum As String
                        If FormatUsesMac(ItemFormat) Then
                            strMacNum = MappedItem.MacNum
                        Else
                            strMacNum = MANUAL_MAC
                        End If
                        If String.IsNullOrWhiteSpace(strMacNum) Then strMacNum = MANUAL_MAC

                        InitParams = New MapParams
                        InitParams.ItemStyle = ItemStyle
                        InitParams.MacNum = strMacNum
                        InitParams.DialCode = strControlCode
                        InitParams.ItemValue = intControlItem
                        InitParams.ItemFormat = ItemFormat
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return InitParams
    End Function
    ''' <summary>
    ''' Reuses the last accepted values only when EntryMode matches, the code is not blank, the
    ''' style is allowed now, and any box they name is still usable.
    ''' </summary>
    Private Function GetLastInitParams() As MapParams
        Dim InitParams As MapParams = Nothing
        Dim strMacNum As String
        Dim CanAdd As Boolean
        Dim StyleAllowed As Boolean
        Dim ItemStyle As DeviceEnums.CodeMapStyles
        Dim BoxData As dbBox = Nothing

        Try
            If (EntryMode = m_LastMode) AndAlso (Not String.IsNullOrWhiteSpace(m_LastMappedCode)) Then
                If (m_LastMappedFormat <> DeviceEnums.CodeMapFormats.Unknown) Then
                    ItemStyle = GetStyleFromFormat(m_LastMappedFormat)
                    Select Case ItemStyle
                        Case DeviceEnums.CodeMapStyles.Unknown
                            ' resulting style is not currently supported so exit
                            Exit Try
                        Case DeviceEnums.CodeMapStyles.HybridFunc
                            StyleAllowed = AllowHybrid
                        Case DeviceEnums.CodeMapStyles.VirtRelay
                            StyleAllowed = AllowVirtual
                        Case Else
                            StyleAllowed = True
                    End Select

                    If StyleAllowed Then
                        If Not FormatUsesMac(m_LastMappedFormat) Then
                            ' Relay and Device need no box, so MacNum stays blank.
                            strMacNum = ""
                            CanAdd = True
                        Else
                            strMacNum = m_LastMacNum
                            If Not String.IsNullOrWhiteSpace(strMacNum) Then
                                ' Manual is accepted as is; a blank MacNum leaves CanAdd False and
                                ' the values are dropped.
                                If (strMacNum = MANUAL_MAC) Then
                                    CanAdd = True
                                Else
                                    If dbAccess.Boxes_GetItem(BoxData, strMacNum) Then
                                        ' A named box must still exist, be in scan state 4, and
                                        ' have serial cards for hybrid or at least one virtual
                                        ' relay for virtual; otherwise the values are dropped.
                                        If (BoxData.ScanState = 4) Then
                                            Select Case ItemStyle
                                                Case DeviceEnums.CodeMapStyles.HybridFunc
                                                    If DEVINFO(BoxData.DevType).HasSerialCards Then
                                                        CanAdd = True
                                                    End If
                                                Case DeviceEnums.CodeMapStyles.VirtRelay
                                                    If (BoxData.VirtRelays > 0) Then
                                                        CanAdd = True
                                                    End If
                                            End Select
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        If CanAdd Then
                            InitParams = New MapParams
                            InitParams.ItemStyle = ItemStyle
                            InitParams.MacNum = strMacNum
                            InitParams.DialCode = m_LastMappedCode
                            InitParams.ItemValue = m_LastMappedValue
                            InitParams.ItemFormat = m_LastMappedFormat
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return InitParams
    End Function
    ''' <summary>
    ''' CtrlGroup maps to a style that FillStyleList never adds, so such an entry opens on the
    ''' default style.
    ''' </summary>
    Private Function GetStyleFromFormat(FormatVal As DeviceEnums.CodeMapFormats) As DeviceEnums.CodeMapStyles
        ' The three hybrid formats share HybridFunc; any unlisted format gives Unknown, which both
        ' callers treat as unusable.
        Select Case FormatVal
            Case DeviceEnums.CodeMapFormats.Relay
                Return DeviceEnums.CodeMapStyles.Relay
            Case DeviceEnums.CodeMapFormats.Device
                Return DeviceEnums.CodeMapStyles.Device
            Case DeviceEnums.CodeMapFormats.CtrlGroup
                Return DeviceEnums.CodeMapStyles.CtrlGroup
            Case DeviceEnums.CodeMapFormats.HybridStnCtrl, DeviceEnums.CodeMapFormats.HybridStnFollow, DeviceEnums.CodeMapFormats.HybridSysFollow
                Return DeviceEnums.CodeMapStyles.HybridFunc
            Case DeviceEnums.CodeMapFormats.VirtRelay
                Return DeviceEnums.CodeMapStyles.VirtRelay
            Case Else
                Return DeviceEnums.CodeMapStyles.Unknown
        End Select
    End Function
    ''' <summary>
    ''' Manual shows a free-text code box; a real device shows the list built by FillHybridCodeList.
    ''' </summary>
    Private Function SetupForHybridDevice(MacNum As String) As Boolean
        Try
            If MacNum = MANUAL_MAC Then
                txtHybridCode.Visible = True
                cboHybridCode.Visible = False
            Else
                txtHybridCode.Visible = False
                cboHybridCode.Visible = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Manual shows free text for both code and relay number, a box shows its lists; only
    ''' visibility changes and contents are untouched.
    ''' </summary>
    Private Function SetupForVirtualDevice(MacNum As String) As Boolean
        Try
            If MacNum = MANUAL_MAC Then
                txtVirtCode.Visible = True
                txtVirtItem.Visible = True
                cboVirtCode.Visible = False
                cboVirtItem.Visible = False
            Else
                txtVirtCode.Visible = False
                txtVirtItem.Visible = False
                cboVirtCode.Visible = True
                cboVirtItem.Visible = True
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

End Class
