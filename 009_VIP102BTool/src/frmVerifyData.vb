' Shows each device from VerDataRecs as a grid row and lets the user pick one settings source per
' device: all tool settings, only the device's network settings, or all device settings. Selecting
' a row fills txtTool from the record's own network, VLAN and Wi-Fi records and txtDevice from its
' VerifyRec, using the same layout so the two boxes can be compared line for line. The caller must
' assign VerDataRecs before the form loads, because Load builds the grid once from it. OK writes
' the choices back into the same clsVerifyData objects as UseAllDevice and UseNetDevice, and
' closes the dialog only when every row has exactly one mark. A hidden Replaced column carries
' WasReplaced so the click handlers can block the all-device choice for replaced devices.
Option Explicit On

Imports System.Text
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Friend Class frmVerifyData

    ''' <summary>
    ''' Mark stored in a selected choice cell, with an empty string meaning unselected. The choice
    ''' columns draw it in the Marlett font set by LoadData, and the handlers and StoreValues
    ''' compare cells against exactly this string.
    ''' </summary>
    Private Const CheckSymbol As String = "a"

    ''' <summary>
    ''' Column indexes must match the order in which LoadData adds columns: name, MAC, the three
    ''' choice columns, then the hidden Replaced column. Reordering the Add calls without updating
    ''' these constants breaks every handler.
    ''' </summary>
    Private Const ColName As Integer = 0
    Private Const ColMac As Integer = 1
    Private Const ColTool As Integer = 2
    Private Const ColNetDevice As Integer = 3
    Private Const ColAllDevice As Integer = 4
    Private Const ColReplaced As Integer = 5

    ''' <summary>
    ''' Per-device data for one grid row. NetRec, VlanRec, WiFiRec, ToolIP and the LastUpdate values
    ''' feed the tool side. VerifyRec and ScanIP feed the device side. WasReplaced, ResolveAll and
    ''' ResolveNet choose the starting mark. UseAllDevice and UseNetDevice are the outputs that
    ''' StoreValues writes.
    ''' </summary>
    Friend Class clsVerifyData
        ''' <summary>
        ''' Strings start empty and every flag starts False, so a bare instance shows its MAC in
        ''' place of a name and begins on the tool choice.
        ''' </summary>
        Public Sub New()
            MacNum = ""
            BoxName = ""
            DevType = 0
            ToolIP = ""
            ScanIP = ""
            VersObj = Nothing
            LastUpdateName = ""
            LastUpdateTime = ""
            WasReplaced = False
            ResolveAll = False
            ResolveNet = False
            UseAllDevice = False
            UseNetDevice = False
            SacFileChanged = False
            NetRec = Nothing
            VlanRec = Nothing
            WiFiRec = Nothing
            VerifyRec = Nothing
        End Sub
        ''' <summary>
        ''' The grid's MAC cell is filled from this value, and RowEnter and StoreValues use that
        ''' cell as the dictionary key, so the key for each entry must equal its MacNum.
        ''' </summary>
        Public Property MacNum As String
        Public Property BoxName As String
        Public Property DevType As Integer
        Public Property ToolIP As String
        Public Property ScanIP As String
        ''' <summary>
        ''' Together with VerifyRec.FeatSet, decides every HasFeature check in RowEnter.
        ''' </summary>
        Public Property VersObj As Version
        Public Property LastUpdateName As String
        Public Property LastUpdateTime As String
        Public Property WasReplaced As Boolean
        Public Property ResolveAll As Boolean
        Public Property ResolveNet As Boolean
        Public Property UseAllDevice As Boolean
        Public Property UseNetDevice As Boolean
        ''' <summary>
        ''' When set, the device text gets a notice line and the tool text gets a blank line in the
        ''' same position.
        ''' </summary>
        Public Property SacFileChanged As Boolean
        Public Property NetRec As dbNetwork
        Public Property VlanRec As dbVLAN
        Public Property WiFiRec As dbWiFi
        Public Property VerifyRec As dbVerifyInfo
    End Class

    ''' <summary>
    ''' Builds the grid once from VerDataRecs. An exception is only traced, and the dialog stays
    ''' open with whatever was built.
    ''' </summary>
    Private Sub frmVerifyData_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Try
            Me.Icon = My.Resources.BoxGray
            LoadData()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub  'frmVerifyData_Load

    ''' <summary>
    ''' The dictionary itself is held, not a copy, so the caller sees the flags that StoreValues
    ''' sets on its objects.
    ''' </summary>
    Private m_VerDataRecs As Dictionary(Of String, clsVerifyData) = Nothing
    Public Property VerDataRecs As Dictionary(Of String, clsVerifyData)
        Set(value As Dictionary(Of String, clsVerifyData))
            m_VerDataRecs = value
        End Set
        Get
            Return m_VerDataRecs
        End Get
    End Property

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Setting DialogResult on a modal form closes it. StoreValues is not called, so
            ' UseAllDevice and UseNetDevice keep their earlier values.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub  'cmdCancel_Click

    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        Try
            ' When validation fails, DialogResult is left unset and the dialog stays open after
            ' the message box so the user can correct the choices.
            If Me.StoreValues() Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub  'cmdOK_Click

    Private Sub dg1_CellClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dg1.CellClick
        Try
            ' Header clicks (row -1) and the name and MAC columns are ignored. Clicking one of the
            ' three choice cells sets it and clears the other two, so the row behaves like a radio
            ' group.
            If (e.RowIndex >= 0) AndAlso ((e.ColumnIndex = ColTool) Or (e.ColumnIndex = ColNetDevice) Or (e.ColumnIndex = ColAllDevice)) Then
                Dim viewRow As DataGridViewRow = dg1.Rows(e.RowIndex)
                Select Case e.ColumnIndex
                    Case ColTool
                        viewRow.Cells(ColTool).Value = CheckSymbol
                        viewRow.Cells(ColNetDevice).Value = ""
                        viewRow.Cells(ColAllDevice).Value = ""
                    Case ColNetDevice
                        viewRow.Cells(ColTool).Value = ""
                        viewRow.Cells(ColNetDevice).Value = CheckSymbol
                        viewRow.Cells(ColAllDevice).Value = ""
                    Case ColAllDevice
                        ' For a replaced device the all-device click changes nothing, and the row
                        ' keeps its earlier mark. The cell holds a Boolean in an Object, and Not
                        ' is applied to it late-bound.
                        If Not viewRow.Cells(ColReplaced).Value Then
                            viewRow.Cells(ColTool).Value = ""
                            viewRow.Cells(ColNetDevice).Value = ""
                            viewRow.Cells(ColAllDevice).Value = CheckSymbol
                        End If
                End Select
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub  'dg1_CellClick

    ''' <summary>
    ''' Applies one choice to every row at once. For the all-device header, replaced rows are
    ''' skipped: with three rows, one of them replaced, two rows get the all-device mark and the
    ''' replaced row keeps its current mark.
    ''' </summary>
    Private Sub dg1_ColumnHeaderMouseClick(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dg1.ColumnHeaderMouseClick
        Try
            If (e.ColumnIndex = ColTool) Or (e.ColumnIndex = ColNetDevice) Or (e.ColumnIndex = ColAllDevice) Then
                Dim viewRow As DataGridViewRow
                For Each viewRow In dg1.Rows
                    Select Case e.ColumnIndex
                        Case ColTool
                            viewRow.Cells(ColTool).Value = CheckSymbol
                            viewRow.Cells(ColNetDevice).Value = ""
                            viewRow.Cells(ColAllDevice).Value = ""
                        Case ColNetDevice
                            viewRow.Cells(ColTool).Value = ""
                            viewRow.Cells(ColNetDevice).Value = CheckSymbol
                            viewRow.Cells(ColAllDevice).Value = ""
                        Case ColAllDevice
                            If Not viewRow.Cells(ColReplaced).Value Then
                                viewRow.Cells(ColTool).Value = ""
                                viewRow.Cells(ColNetDevice).Value = ""
                                viewRow.Cells(ColAllDevice).Value = CheckSymbol
                            End If
                    End Select
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub  'dg1_ColumnHeaderMouseClick

    ' XP. No longer changing the row color on hover, so this function works fine.
    ' Win7, bug. The "RowEnter" event gets triggered prematurely when scrolling with hover color change
    '           implemented, causing a mismatch between the row index selected and the data record loaded.
    ' Bug in the NET framework.  Any change in cell back color causes Win7 to redraw the whole grid
    '           incorrectly.
    Private Sub dg1_RowEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dg1.RowEnter
        Try
            ' Stays Nothing when the index is out of range or the MAC is not in the dictionary,
            ' which leaves both boxes empty.
            Dim dataRec As clsVerifyData = Nothing
            Dim rowIdx As Integer = e.RowIndex

            ' Cleared first so that a row without a record does not keep showing the previous
            ' row's text.
            txtTool.Text = ""
            txtDevice.Text = ""
            If (dg1.Rows.Count > 0) AndAlso ((rowIdx >= 0) And (rowIdx <= dg1.Rows.Count - 1)) Then
                ' The MAC cell is the lookup key into m_VerDataRecs.
                Dim macVal As String = CType(dg1.Rows(rowIdx).Cells(ColMac).Value, String)
                If Not (m_VerDataRecs Is Nothing) AndAlso m_VerDataRecs.ContainsKey(macVal) Then
                    dataRec = m_VerDataRecs.Item(macVal)
                End If
            End If

            If Not (dataRec Is Nothing) Then
                Dim devType As Integer = dataRec.DevType
                Dim devVers As Version = dataRec.VersObj
                ' The device's feature set and version drive every HasFeature check below in both
                ' passes, so the tool side is filtered by the device's features as well.
                Dim featSet As FeatureSet = dataRec.VerifyRec.FeatSet

                ' One builder is reused for both passes and emptied at the start of each.
                Dim newLine As StringBuilder = New StringBuilder(500)
                ' Pass 1 builds txtTool from the record's own data and ToolIP. Pass 2 builds
                ' txtDevice from VerifyRec and ScanIP. Shared formatting keeps the two texts
                ' aligned.
                For typeLoop As Integer = 1 To 2
                    Dim tmpFeature As Boolean = False
                    newLine.Remove(0, newLine.Length)

                    ' Falls back to the MAC when the name is empty, matching the grid's name
                    ' column.
                    Dim boxName As String = dataRec.BoxName
                    If Len(boxName) = 0 Then
                        boxName = dataRec.MacNum
                    End If
                    newLine.Append(boxName)
                    newLine.Append(ControlChars.NewLine)

                    ' Add the transaction notice
                    If dataRec.ResolveAll Then
                        ' Update stamps appear only when ResolveAll is set. Pass 1 takes the
                        ' record's own stamps and pass 2 takes VerifyRec's.
                        Dim updName As String = Nothing
                        Dim updTime As String = Nothing
                        If typeLoop = 1 Then
                            updName = dataRec.LastUpdateName
                            updTime = dataRec.LastUpdateTime
                        Else
                            updName = dataRec.VerifyRec.LastUpdateName
                            updTime = dataRec.VerifyRec.LastUpdateTime
                        End If
                        newLine.Append("Last Updated By:  ")
                        newLine.Append(updName)
                        newLine.Append(ControlChars.NewLine)
                        newLine.Append("Last Updated On:  ")
                        newLine.Append(updTime)
                        newLine.Append(ControlChars.NewLine)
                    End If

                    ' Add the SAC file if it has changed
                    If dataRec.SacFileChanged Then
                        If typeLoop = 1 Then
                            ' The tool side gets only a blank line, so the sections that follow
                            ' start at the same line as the device text, which has a one-line
                            ' notice here.
                            newLine.Append(ControlChars.NewLine)
                        Else
                            newLine.Append("System Access Code settings have changed")
                            newLine.Append(ControlChars.NewLine)
                        End If
                    End If

                    ' Blank line separating the header lines from the settings.
                    newLine.Append(ControlChars.NewLine)

                    ' See if the device is set up to use fixed network characteristics. 
                    ' If so, we omit sost of the info and just show the last known IP address.
                    If Not DEVINFO(devType).FixedNetwork Then
                        ' Do the network
                        Dim enableDHCP As Boolean = False
                        Dim ipaVal As String = ""
                        Dim snmVal As String = ""
                        Dim gwyVal As String = ""
                        Dim dn1Val As String = ""
                        Dim dn2Val As String = ""

                        ' Reset before the VLAN chain below, where it marks that a VLAN mode has
                        ' already been written.
                        tmpFeature = False

                        Dim netVals As dbNetwork = Nothing
                        Dim vlanVals As dbVLAN = Nothing
                        Dim wfVals As dbWiFi = Nothing
                        ' In pass 2 a missing VerifyRec leaves all three records Nothing, which
                        ' suppresses the network, VLAN and Wi-Fi sections.
                        If typeLoop = 1 Then
                            netVals = dataRec.NetRec
                            vlanVals = dataRec.VlanRec
                            wfVals = dataRec.WiFiRec
                        Else
                            If Not (dataRec.VerifyRec Is Nothing) Then
                                With dataRec.VerifyRec
                                    netVals = .NetVals
                                    vlanVals = .VlanVals
                                    wfVals = .WiFiVals
                                End With
                            End If
                        End If

                        ' The VLAN and Wi-Fi sections are nested inside this check, so without a
                        ' network record neither appears, even if VLAN or Wi-Fi records exist.
                        If Not (netVals Is Nothing) Then
                            With netVals
                                enableDHCP = .EditDHCP
                                ipaVal = .EditIP
                                snmVal = .NetMask
                                gwyVal = .Gateway
                                dn1Val = .DNS1
                                dn2Val = .DNS2
                            End With

                            If enableDHCP Then
                                newLine.Append("DHCP:  Enabled")
                                ' With DHCP on, the stored EditIP is replaced by the address known
                                ' for that side: ToolIP in pass 1, ScanIP in pass 2. It is shown
                                ' only when IsDefinedAddress accepts it, so the DHCP line may
                                ' stand alone.
                                ipaVal = If(typeLoop = 1, dataRec.ToolIP, dataRec.ScanIP)
                                If DeviceSupport.IsDefinedAddress(ipaVal) Then
                                    newLine.Append(ControlChars.NewLine)
                                    newLine.Append("IP Address:  ")
                                    newLine.Append(ipaVal)
                                End If
                            Else
                                ' For a static setup each label is always written and only its
                                ' value is omitted when undefined, which keeps the line count the
                                ' same on both sides.
                                newLine.Append("DHCP:  Disabled")
                                newLine.Append(ControlChars.NewLine)

                                newLine.Append("IP Address:")
                                If DeviceSupport.IsDefinedAddress(ipaVal) Then
                                    newLine.Append("  ")
                                    newLine.Append(ipaVal)
                                End If
                                newLine.Append(ControlChars.NewLine)

                                newLine.Append("Subnet Mask:")
                                If DeviceSupport.IsDefinedAddress(snmVal) Then
                                    newLine.Append("  ")
                                    newLine.Append(snmVal)
                                End If
                                newLine.Append(ControlChars.NewLine)

                                newLine.Append("Gateway:")
                                If DeviceSupport.IsDefinedAddress(gwyVal) Then
                                    newLine.Append("  ")
                                    newLine.Append(gwyVal)
                                End If

                                ' DNS lines are left out for device types flagged IgnoresDNS. Each
                                ' optional section starts with its own newline, so the text never
                                ' ends with a trailing newline.
                                If Not DEVINFO(devType).IgnoresDNS Then
                                    newLine.Append(ControlChars.NewLine)
                                    newLine.Append("Preferred DNS:")
                                    If DeviceSupport.IsDefinedAddress(dn1Val) Then
                                        newLine.Append("  ")
                                        newLine.Append(dn1Val)
                                    End If
                                    newLine.Append(ControlChars.NewLine)

                                    newLine.Append("Alternate DNS:")
                                    If DeviceSupport.IsDefinedAddress(dn2Val) Then
                                        newLine.Append("  ")
                                        newLine.Append(dn2Val)
                                    End If
                                End If
                            End If

                            ' The VLAN line appears only when the device has VLAN_Main. Modes are
                            ' tried in fixed order (static, DHCP, LLDP), and the first one that is
                            ' both supported and active wins; otherwise Disabled is written.
                            ' Example: StaticID 5 with VlanLLDP also true on a device supporting
                            ' both gives "VLAN:  Static ( 5 )".
                            If DEVINFO(devType).VLAN_Main.HasFeature(featSet, devVers) Then
                                newLine.Append(ControlChars.NewLine)
                                newLine.Append("VLAN:  ")
                                If (vlanVals Is Nothing) Then
                                    newLine.Append("Unknown")
                                Else
                                    If Not tmpFeature AndAlso DEVINFO(devType).VLAN_Static.HasFeature(featSet, devVers) Then
                                        If (vlanVals.StaticID > 0) Then
                                            newLine.Append(String.Format("Static ( {0} )", vlanVals.StaticID))
                                            tmpFeature = True
                                        End If
                                    End If
                                    If Not tmpFeature AndAlso DEVINFO(devType).VLAN_DHCP.HasFeature(featSet, devVers) Then
                                        ' A DHCP VLAN is reported only when network DHCP is also
                                        ' enabled.
                                        If enableDHCP And vlanVals.VlanDHCP Then
                                            newLine.Append("DHCP")
                                            tmpFeature = True
                                        End If
                                    End If
                                    If Not tmpFeature AndAlso DEVINFO(devType).VLAN_LLDP.HasFeature(featSet, devVers) Then
                                        If vlanVals.VlanLLDP Then
                                            newLine.Append("LLDP")
                                            ' App types 1 and 2 add a suffix and any other value
                                            ' adds none. The LLDP timeout then goes on its own
                                            ' line.
                                            Select Case vlanVals.VlanAppType
                                                Case 1
                                                    newLine.Append(" : Voice")
                                                Case 2
                                                    newLine.Append(" : Voice Signaling")
                                            End Select
                                            newLine.Append(ControlChars.NewLine)
                                            newLine.Append(String.Format("LLDP Timeout:  {0}", vlanVals.LLDPTimeout))
                                            tmpFeature = True
                                        End If
                                    End If
                                    ' Reached when no supported mode is active, including when
                                    ' StaticID is 0 and both VLAN flags are off.
                                    If Not tmpFeature Then
                                        newLine.Append("Disabled")
                                        tmpFeature = True
                                    End If
                                End If
                            End If

                            If DEVINFO(devType).WiFi_Main.HasFeature(featSet, devVers) Then
                                newLine.Append(ControlChars.NewLine)

                                ' Without a Wi-Fi record only the unknown status is shown.
                                If (wfVals Is Nothing) Then
                                    newLine.Append("Wi-Fi:  Unknown Status")
                                Else
                                    ' Interface config 1 prints Ethernet Only with no SSID. 2
                                    ' prints Wi-Fi Only. Any other value prints Wi-Fi Connection.
                                    ' The last two are followed by the SSID, or Not Configured
                                    ' when it is blank.
                                    If (wfVals.IntfConfig = 1) Then
                                        newLine.Append("Ethernet Only")
                                    Else
                                        If (wfVals.IntfConfig = 2) Then
                                            newLine.Append("Wi-Fi Only:  ")
                                        Else
                                            newLine.Append("Wi-Fi Connection:  ")
                                        End If
                                        If String.IsNullOrWhiteSpace(wfVals.WiFiSSID) Then
                                            newLine.Append("Not Configured")
                                        Else
                                            newLine.Append(wfVals.WiFiSSID)
                                        End If
                                        If DEVINFO(devType).WiFi_AP.HasFeature(featSet, devVers) Then
                                            newLine.Append(ControlChars.NewLine)
                                            newLine.Append("Access Point:  ")
                                            ' The access point shows Disabled, then Enabled when
                                            ' its SSID is blank, otherwise the SSID.
                                            If wfVals.APEnabled = False Then
                                                newLine.Append("Disabled")
                                            ElseIf String.IsNullOrWhiteSpace(wfVals.APSSID) Then
                                                newLine.Append("Enabled")
                                            Else
                                                newLine.Append(wfVals.APSSID)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' The replacement notice goes on the tool text only, read from the hidden
                    ' Replaced cell of the current row.
                    If (typeLoop = 1) AndAlso CType(dg1.Rows(rowIdx).Cells(ColReplaced).Value, Boolean) Then
                        newLine.Append(ControlChars.NewLine)
                        newLine.Append(ControlChars.NewLine)
                        newLine.Append("REPLACEMENT PENDING")
                    End If

                    If typeLoop = 1 Then
                        txtTool.Text = newLine.ToString()
                    Else
                        txtDevice.Text = newLine.ToString()
                    End If
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub  'dg1_RowEnter

    ''' <summary>
    ''' Rebuilds all columns and rows from m_VerDataRecs each time it is called. Returns False after
    ''' tracing an exception, though Load does not check the result.
    ''' </summary>
    Private Function LoadData() As Boolean
        Try
            lblMsg.ForeColor = WORK_COLOR
            ' Rows are cleared before columns, leaving the grid empty before the new layout is
            ' added.
            dg1.Rows.Clear()
            dg1.Columns.Clear()
            dg1.AutoGenerateColumns = False
            dg1.AllowUserToResizeRows = False
            dg1.AllowUserToAddRows = False
            dg1.AllowUserToDeleteRows = False
            dg1.MultiSelect = False
            dg1.RowHeadersVisible = False
            dg1.ScrollBars = ScrollBars.Both
            dg1.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' Header visual styles are turned off so the custom header styles take effect. Copying
            ' the normal colors into the selection colors keeps headers looking the same when
            ' selected.
            dg1.EnableHeadersVisualStyles = False
            dg1.ColumnHeadersDefaultCellStyle.SelectionBackColor = dg1.ColumnHeadersDefaultCellStyle.BackColor
            dg1.ColumnHeadersDefaultCellStyle.SelectionForeColor = dg1.ColumnHeadersDefaultCellStyle.ForeColor
            dg1.ColumnHeadersDefaultCellStyle.Padding = New Padding(0, 1, 0, 1)

            ' middleStyle centers the choice column headers. checkFont centers the cells and draws
            ' them in Marlett, which is how CheckSymbol is displayed.
            Dim middleStyle As New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.MiddleCenter}
            Dim checkFont As New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.MiddleCenter,
                                                         .Font = New Font("Marlett", 10.0!, FontStyle.Regular, GraphicsUnit.Point)}

            ' GOOD_COLOR text marks the names of replaced devices, matching lblReplaceMsg.
            Dim txtStyle As New DataGridViewCellStyle With {.ForeColor = GOOD_COLOR}

            Dim newCol As DataGridViewTextBoxColumn = Nothing
            ' Visible columns share the width by FillWeight 150, 130, 100, 100, 100, so the name
            ' column gets 150 of 580, about 26 percent.
            newCol = New DataGridViewTextBoxColumn With {.FillWeight = 150.0F, .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill,
                                                         .SortMode = DataGridViewColumnSortMode.NotSortable}
            newCol.HeaderText = "Name"
            newCol.ValueType = GetType(String)
            ' Read-only cells can be changed only through the click handlers, so no typed text can
            ' reach the mark comparisons.
            newCol.ReadOnly = True
            dg1.Columns.Add(newCol)
            newCol = New DataGridViewTextBoxColumn With {.FillWeight = 130.0F, .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill,
                                                         .SortMode = DataGridViewColumnSortMode.NotSortable}
            newCol.HeaderText = "MAC Address"
            newCol.ValueType = GetType(String)
            newCol.ReadOnly = True
            dg1.Columns.Add(newCol)
            newCol = New DataGridViewTextBoxColumn With {.FillWeight = 100.0F, .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill,
                                                         .SortMode = DataGridViewColumnSortMode.NotSortable}
            newCol.HeaderText = "Use All Tool Settings"
            newCol.ValueType = GetType(String)
            newCol.ReadOnly = True
            ' Only the three choice columns get the centered header and the Marlett cell style.
            newCol.HeaderCell.Style = middleStyle
            newCol.DefaultCellStyle = checkFont
            dg1.Columns.Add(newCol)
            newCol = New DataGridViewTextBoxColumn With {.FillWeight = 100.0F, .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill,
                                                         .SortMode = DataGridViewColumnSortMode.NotSortable}
            newCol.HeaderText = "Use Device Network Only"
            newCol.ValueType = GetType(String)
            newCol.ReadOnly = True
            newCol.HeaderCell.Style = middleStyle
            newCol.DefaultCellStyle = checkFont
            dg1.Columns.Add(newCol)
            newCol = New DataGridViewTextBoxColumn With {.FillWeight = 100.0F, .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill,
                                                         .SortMode = DataGridViewColumnSortMode.NotSortable}
            newCol.HeaderText = "Use All Device Settings"
            newCol.ValueType = GetType(String)
            newCol.ReadOnly = True
            newCol.HeaderCell.Style = middleStyle
            newCol.DefaultCellStyle = checkFont
            dg1.Columns.Add(newCol)
            ' Hidden: the column only stores the Replaced flag for the handlers and
            ' RowEnter.
            newCol = New DataGridViewTextBoxColumn With {.AutoSizeMode = DataGridViewAutoSizeColumnMode.None,
                                                         .SortMode = DataGridViewColumnSortMode.NotSortable}
            newCol.HeaderText = "Replaced"
            ' Boolean value type, so the Not test in the click handlers and the CType in RowEnter
            ' receive a Boolean.
            newCol.ValueType = GetType(Boolean)
            newCol.ReadOnly = True
            newCol.Visible = False
            dg1.Columns.Add(newCol)

            ' Decides at the end whether lblReplaceMsg is shown.
            Dim anyReplace As Boolean = False
            If Not (m_VerDataRecs Is Nothing) AndAlso (m_VerDataRecs.Count > 0) Then
                ' Rows appear in the dictionary's enumeration order.
                For Each verRec As clsVerifyData In m_VerDataRecs.Values
                    Dim macVal As String = verRec.MacNum
                    Dim boxName As String = verRec.BoxName
                    If Len(boxName) = 0 Then
                        boxName = macVal
                    End If

                    Dim newRow As New DataGridViewRow
                    ' CreateCells gives the row one cell per grid column, so it must run after all
                    ' columns are added.
                    newRow.CreateCells(dg1)
                    newRow.Cells(ColName).Value = boxName
                    newRow.Cells(ColMac).Value = macVal
                    ' The starting mark follows a fixed precedence: WasReplaced gives net device,
                    ' then ResolveAll gives all device, then ResolveNet gives net device,
                    ' otherwise tool. Example: WasReplaced and ResolveAll both True gives the net
                    ' device mark.
                    If verRec.WasReplaced Then
                        anyReplace = True
                        newRow.Cells(ColName).Style = txtStyle
                        newRow.Cells(ColTool).Value = ""
                        newRow.Cells(ColNetDevice).Value = CheckSymbol
                        newRow.Cells(ColAllDevice).Value = ""
                    ElseIf verRec.ResolveAll Then
                        newRow.Cells(ColTool).Value = ""
                        newRow.Cells(ColNetDevice).Value = ""
                        newRow.Cells(ColAllDevice).Value = CheckSymbol
                    ElseIf verRec.ResolveNet Then
                        newRow.Cells(ColTool).Value = ""
                        newRow.Cells(ColNetDevice).Value = CheckSymbol
                        newRow.Cells(ColAllDevice).Value = ""
                    Else
                        newRow.Cells(ColTool).Value = CheckSymbol
                        newRow.Cells(ColNetDevice).Value = ""
                        newRow.Cells(ColAllDevice).Value = ""
                    End If
                    ' Stored so the click handlers and RowEnter can read the replaced state from
                    ' the row alone.
                    newRow.Cells(ColReplaced).Value = verRec.WasReplaced

                    dg1.Rows.Add(newRow)
                Next
            End If

            ' The replacement label is shown only when at least one row was replaced.
            If anyReplace Then
                lblReplaceMsg.ForeColor = GOOD_COLOR
                lblReplaceMsg.Visible = True
            Else
                lblReplaceMsg.Visible = False
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function  'LoadData

    ''' <summary>
    ''' Checks every row for exactly one mark and writes the chosen flags into the matching record.
    ''' The loop stops at the first bad row, showing a single message and returning False. Rows
    ''' before that row have already been written. An empty grid returns True.
    ''' </summary>
    Private Function StoreValues() As Boolean
        Try
            Dim macVal As String
            Dim useTool As String
            Dim useNet As String
            Dim useAll As String
            Dim allCount As Integer
            Dim validSettings As Boolean = True
            If dg1.Rows.Count > 0 Then
                For mapLoop As Integer = 0 To (dg1.Rows.Count - 1)
                    allCount = 0
                    ' The MAC cell is the key. A key missing from the dictionary makes Item throw,
                    ' which returns False through the Catch.
                    macVal = CType(dg1.Rows(mapLoop).Cells(ColMac).Value, String)
                    useTool = CType(dg1.Rows(mapLoop).Cells(ColTool).Value, String)
                    useNet = CType(dg1.Rows(mapLoop).Cells(ColNetDevice).Value, String)
                    useAll = CType(dg1.Rows(mapLoop).Cells(ColAllDevice).Value, String)

                    ' Counts marks in the row, so both zero and several marks fail the check
                    ' below.
                    If useTool = CheckSymbol Then
                        allCount += 1
                    End If
                    If useNet = CheckSymbol Then
                        allCount += 1
                    End If
                    If useAll = CheckSymbol Then
                        allCount += 1
                    End If

                    If allCount <> 1 Then
                        validSettings = False
                        MsgBox("A single choice must be selected for each device.", MsgBoxStyle.Exclamation, "Selection Required")
                    ElseIf (useAll = CheckSymbol) Then
                        m_VerDataRecs.Item(macVal).UseAllDevice = True
                        m_VerDataRecs.Item(macVal).UseNetDevice = False
                    ElseIf (useNet = CheckSymbol) Then
                        m_VerDataRecs.Item(macVal).UseAllDevice = False
                        m_VerDataRecs.Item(macVal).UseNetDevice = True
                    Else
                        m_VerDataRecs.Item(macVal).UseAllDevice = False
                        m_VerDataRecs.Item(macVal).UseNetDevice = False
                    End If

                    If Not validSettings Then
                        Exit For
                    End If
                Next mapLoop
            End If

            Return validSettings
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ' A failure returns False, so cmdOK_Click leaves the dialog open.
            Return False
        End Try
    End Function  'StoreValues

End Class  'frmVerifyData
