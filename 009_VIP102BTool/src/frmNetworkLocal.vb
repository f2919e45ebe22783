' Edits one device's local network settings, keyed by MacNum: V2 audio and control ports and
' multicast addresses, the DSCP (TOS bits) value, and, for RCA-type devices only, the RCA control
' multicast address and port. On load, the DSCP combo is filled before the saved values are read,
' so a stored value can be matched to an existing entry. OK runs VerifyData and then SaveData,
' which writes every change in one database transaction and flags the device as needing an update.
' The m_HasRCA flag, set by LoadData, decides which fields are shown, defaulted, checked and
' saved. MacNum must be set before the form loads.
Option Strict Off
Option Explicit On

Imports VoipDeviceInfo
Imports VoipDataAccess
Imports VoipDataAccess.DataItems

Friend Class frmNetworkLocal
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Must be assigned through MacNum before the form is shown, because Load reads it at once to
	''' find the device type and its stored rows.
	''' </summary>
	Private m_MacNum As String 'Id for what is being queried
    ''' <summary>
    ''' True only when the device type's PropType is RCA; it stays False when the device type cannot
    ''' be found.
    ''' </summary>
    Private m_HasRCA As Boolean
	''' <summary>
	''' Set by every edit through FieldChanged; SaveData writes nothing while it is False.
	''' </summary>
	Private m_InfoChanged As Boolean 'Indicates if any field has been changed
	
    ''' <summary>
    ''' Resets the RCA flag before LoadData decides it. The Finally clears m_InfoChanged so that
    ''' text set while loading does not count as a user edit.
    ''' </summary>
    Private Sub frmNetworkLocal_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            m_HasRCA = False

            Me.Icon = My.Resources.BoxGray

            ' The combo must be filled first so LoadData can select the stored DSCP value instead
            ' of adding a duplicate entry.
            FillTOSBits()
            LoadData()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            'Set the flag for whether info has changed
            m_InfoChanged = False

        End Try

    End Sub

	
	Public Property MacNum() As String
		Get
			MacNum = m_MacNum
		End Get
		Set(ByVal Value As String)
			m_MacNum = Value
		End Set
	End Property
	
	''' <summary>
	''' Closes without saving; any edits are discarded.
	''' </summary>
	Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try

            Me.Close()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
	End Sub
	
    ''' <summary>
    ''' Fills the port and multicast boxes with default values. Each text change fires FieldChanged,
    ''' so pressing Defaults marks the data as changed and OK will save it.
    ''' </summary>
    Private Sub cmdDefaults_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDefaults.Click
        Try
            txtV2AudioPort.Text = CStr(DEF_NET_V2AUDIOPORT)
            txtV2AudioMcast.Text = "239.1.1.3"
            txtV2CtlPort.Text = CStr(DEF_NET_V2CTLPORT)
            txtV2CtlMcast.Text = "239.1.1.4"

            ' Selects the combo entry whose value is 184, if such an entry exists.
            SelectComboByValue(cboTOSBits, 184)

            ' RCA defaults are applied only when the RCA fields are shown; otherwise they would be
            ' filled in hidden boxes.
            If m_HasRCA Then
                txtRcaCtlMcast.Text = "239.59.1.10"
                txtRcaCtlPort.Text = CStr(DEF_RCA_CTL_PORT)
            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Closes only after a successful save. If SaveData returned False without VerifyData having
    ''' shown its own message, a generic error is shown so the user always gets one message.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Dim bMsgShown As Boolean

            If SaveData(bMsgShown) Then
                Me.Close()
            Else
                If Not bMsgShown Then
                    'UPGRADE_WARNING: Couldn't resolve default property of object MsgBox(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    MsgBox("The Local Network Settings could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Filters keys typed into the multicast boxes. A zero code after the helper call marks the key
    ''' as rejected, and setting Handled drops it. If an error occurs, the key is also dropped.
    ''' </summary>
    Private Sub IPBoxKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtRcaCtlMcast.KeyPress, txtV2CtlMcast.KeyPress, txtV2AudioMcast.KeyPress
        Try
            'Only allow digits and '.' char
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_IPDigits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub


    ''' <summary>
    ''' Same filtering as IPBoxKeyPress, but for the port boxes, using the digit-only helper.
    ''' </summary>
    Private Sub NumBoxKeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtV2AudioPort.KeyPress, txtV2CtlPort.KeyPress, txtRcaCtlPort.KeyPress
        Try
            'Only allow digits
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub


	
	''' <summary>
	''' Shared handler for every editable field; it only raises the flag that SaveData checks.
	''' </summary>
	Private Sub FieldChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtV2AudioPort.TextChanged, txtV2AudioMcast.TextChanged, txtV2CtlPort.TextChanged, txtV2CtlMcast.TextChanged, txtRcaCtlMcast.TextChanged, txtRcaCtlPort.TextChanged, cboTOSBits.SelectedIndexChanged
        Try
            m_InfoChanged = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
	End Sub
	
    ''' <summary>
    ''' Rebuilds the combo from the DSCP list supplied by DeviceInfo. Each item holds the numeric
    ''' value together with its description. Entries with an empty description are skipped and make
    ''' the result False, but the remaining entries are still added.
    ''' </summary>
    Private Function FillTOSBits() As Boolean
        Try
            Dim AllOK As Boolean
            Dim Idx As Integer
            Dim Desc As String

            AllOK = True

            ' BeginUpdate stops the combo from redrawing while items are added; the Finally makes
            ' sure EndUpdate runs even if an error occurs.
            cboTOSBits.BeginUpdate()
            cboTOSBits.Items.Clear()

            Dim dscpList As List(Of DeviceEnums.DSCP_Bytes) = DeviceInfo.GetDSCPBytes

            For Each dbyte As DeviceEnums.DSCP_Bytes In dscpList
                Idx = CInt(dbyte)
                Desc = DeviceInfo.GetDSCPFullDesc(Idx)
                If Desc.Length = 0 Then
                    AllOK = False
                Else
                    cboTOSBits.Items.Add(New clsItemForList(Idx, Desc))
                End If
            Next

            FillTOSBits = AllOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillTOSBits = False

        Finally
            cboTOSBits.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' Reads the device type, the RCA properties if any, and the network row, then copies them into
    ''' the controls. A failed lookup sets the result to False but does not stop the later steps, so
    ''' whatever could be read is still shown.
    ''' </summary>
    Private Function LoadData() As Boolean
        Dim bAllOK As Boolean
        Dim Idx As Integer
        Dim iTOSBits As Integer
        Dim sDesc As String
        Dim dbNet As dbNetwork = Nothing
        Dim dbRCA As dbRCAProps = Nothing

        Try
            bAllOK = True
            m_HasRCA = False

            Dim devTypeIdx As Integer = dbAccess.Boxes_GetDeviceType(m_MacNum)
            If devTypeIdx < 0 Then
                bAllOK = False
            Else
                If DEVINFO(devTypeIdx).PropType = VoipDeviceInfo.DeviceEnums.PropTypes.RCA Then
                    m_HasRCA = True
                End If
            End If

            ' For devices that are not RCA, the RCA row is hidden and the DSCP label and combo are
            ' moved up into its place, so no gap is left.
            If m_HasRCA Then
                If Not dbAccess.RCAProps_GetItem(m_MacNum, dbRCA) Then
                    bAllOK = False
                Else
                    txtRcaCtlMcast.Text = dbRCA.RcaCtlMcast
                    txtRcaCtlPort.Text = dbRCA.RcaCtlPort
                End If
            Else
                txtRcaCtlMcast.Visible = False
                lblRcaCtlMcast.Visible = False
                txtRcaCtlPort.Visible = False
                lblRcaCtlPort.Visible = False
                lblTOSBits.Top = lblRcaCtlMcast.Top
                cboTOSBits.Top = txtRcaCtlMcast.Top
            End If

            If Not dbAccess.Network_GetItem(dbNet, m_MacNum) Then
                bAllOK = False
            Else
                txtV2AudioPort.Text = dbNet.V2AudioPort
                txtV2AudioMcast.Text = dbNet.V2AudioMcast
                txtV2CtlPort.Text = dbNet.V2CtlPort
                txtV2CtlMcast.Text = dbNet.V2CtlMcast

                iTOSBits = dbNet.TOSBits

                ' A stored value that is not already in the combo is added and selected. If
                ' DeviceInfo has no description for it, for example for a value of 7, the entry is
                ' shown as "Unknown ( 7 )".
                If Not SelectComboByValue(cboTOSBits, iTOSBits) Then
                    sDesc = DeviceInfo.GetDSCPFullDesc(iTOSBits)
                    If sDesc.Length = 0 Then
                        sDesc = "Unknown ( " & iTOSBits & " )"
                    End If

                    Idx = cboTOSBits.Items.Add(New clsItemForList(iTOSBits, sDesc))
                    cboTOSBits.SelectedIndex = Idx
                End If
            End If

            LoadData = bAllOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            LoadData = False

        Finally
            'Set the flag for whether info has changed
            m_InfoChanged = False
        End Try
    End Function

    ''' <summary>
    ''' Returns True without touching the database when nothing was changed. Otherwise it verifies
    ''' the input, builds a dbNetwork from the controls, and runs every update inside one
    ''' transaction. MsgShown reports whether VerifyData has already shown a message to the user.
    ''' </summary>
    Private Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim dbNetNew As dbNetwork = Nothing
        Dim dbNetOld As dbNetwork = Nothing
        Dim bAllOK As Boolean
        Dim TransId As String = ""
        Dim sRCACtlMcast As String = ""
        Dim iRCACtlPort As Integer

        Dim addrTypes As List(Of DeviceEnums.NetAddrTypes) = Nothing
        Dim portTypes As List(Of DeviceEnums.NetPortTypes) = Nothing


        Try
            bAllOK = True

            MsgShown = False

            If m_InfoChanged Then
                'Do crosscheck of input values 
                If Not VerifyData(MsgShown) Then
                    bAllOK = False
                Else
                    Me.Cursor = Cursors.WaitCursor

                    Dim devTypeIdx As Integer = dbAccess.Boxes_GetDeviceType(m_MacNum)
                    If devTypeIdx < 0 Then
                        bAllOK = False
                    Else
                        dbNetNew = New dbNetwork
                        dbNetNew.MacNum = m_MacNum
                        dbNetNew.V2AudioPort = Val(txtV2AudioPort.Text)
                        dbNetNew.V2AudioMcast = txtV2AudioMcast.Text
                        dbNetNew.V2CtlPort = Val(txtV2CtlPort.Text)
                        dbNetNew.V2CtlMcast = txtV2CtlMcast.Text

                        ' VerifyData has already made sure an item is selected, so this cast has
                        ' an item to work on.
                        dbNetNew.TOSBits = DirectCast(cboTOSBits.SelectedItem, clsItemForList).ItemVal

                        ' The address types whose stored addresses Network_UpdateAddrPorts will
                        ' replace with the new values.
                        addrTypes = New List(Of DeviceEnums.NetAddrTypes)
                        addrTypes.Add(DeviceEnums.NetAddrTypes.V2Ctl)
                        addrTypes.Add(DeviceEnums.NetAddrTypes.V2Audio)

                        ' For device types with RouterVals, the current network row is read before
                        ' anything is written. Devices_UpdateMultiRoutes needs these old values,
                        ' together with the new ones, to update the routes; reading them after the
                        ' update would return the new values instead.
                        If DEVINFO(devTypeIdx).RouterVals Then
                            If Not dbAccess.Network_GetItem(dbNetOld, m_MacNum) Then
                                bAllOK = False
                            Else
                                portTypes = New List(Of DeviceEnums.NetPortTypes)
                                portTypes.Add(DeviceEnums.NetPortTypes.V2CtlPort)
                                portTypes.Add(DeviceEnums.NetPortTypes.V2AudioPort)
                            End If
                        End If

                        If m_HasRCA Then
                            sRCACtlMcast = txtRcaCtlMcast.Text
                            ' Val turns text that is not numeric into 0; VerifyData has already
                            ' rejected invalid ports.
                            iRCACtlPort = Val(txtRcaCtlPort.Text)
                        End If

                        If bAllOK Then

                            ' Once a transaction has begun, each step runs only while every
                            ' earlier step has succeeded. The first failure skips all later steps,
                            ' and the work is rolled back as a whole.
                            If Not dbAccess.Transaction_Begin(TransId) Then
                                bAllOK = False
                            Else
                                'Update NetworkInfo and DeviceAddresses for all changes made
                                If bAllOK Then
                                    If Not dbAccess.Network_UpdateAddrPorts(dbNetNew, addrTypes) Then
                                        bAllOK = False
                                    End If
                                End If

                                'Update NetworkInfo TOSBits value for all changes made
                                If bAllOK Then
                                    ' Uses the MacNum property, which returns the same value as
                                    ' m_MacNum.
                                    If Not dbAccess.Network_UpdateTOSBits(MacNum, dbNetNew.TOSBits) Then
                                        bAllOK = False
                                    End If
                                End If

                                'Call Devices_UpdateMultiRoutes to update all MultiRoutes for all changes made
                                If bAllOK Then
                                    ' Routes are updated only for RouterVals device types, using
                                    ' the old row captured before the transaction began.
                                    If DEVINFO(devTypeIdx).RouterVals AndAlso Not dbAccess.Devices_UpdateMultiRoutes(m_MacNum, dbNetOld, dbNetNew, portTypes) Then
                                        bAllOK = False
                                    End If
                                End If

                                'Need to save new values for the CtlMcast and the CtlPort for RCA
                                If bAllOK Then
                                    If m_HasRCA AndAlso Not dbAccess.RCAProps_UpdateCtlVals(m_MacNum, sRCACtlMcast, iRCACtlPort) Then
                                        bAllOK = False
                                    End If
                                End If

                                If bAllOK Then
                                    ' Marks the device in the database as needing an update,
                                    ' within the same transaction as the setting changes.
                                    If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
                                        bAllOK = False
                                    End If
                                End If

                                If Not bAllOK Then
                                    ' Undoes every write made since Transaction_Begin.
                                    dbAccess.Transaction_Rollback()
                                Else
                                    If Not dbAccess.Transaction_Commit() Then
                                        bAllOK = False
                                    Else
                                        'Indicate that update is required
                                        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)

                                    End If
                                End If
                            End If

                        End If

                    End If

                End If

            End If

            SaveData = bAllOK

        Catch ex As Exception
            bAllOK = False
            ' An exception at any point rolls back using the transaction id; the id is still empty
            ' if the exception came before Transaction_Begin.
            dbAccess.Transaction_Rollback(TransId)
            Trace.WriteLine(ex.ToString)
            SaveData = False

        Finally
            ' Restores the cursor on every path, including early returns and exceptions.
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Checks the ports first, then the multicast addresses, then uniqueness, then DSCP. It stops
    ''' at the first problem, shows a single message and focuses the control at fault. There are
    ''' three port and address fields with RCA and two without.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        Dim bAllOK As Boolean
        Dim Idx As Integer
        Dim sMsg As String
        Dim cCtrl As System.Windows.Forms.Control = Nothing
        Dim txtCtl As TextBox = Nothing
        Dim iPortUnique As Integer
        Dim iIPAddrUnique As Integer
        Dim sDesc As String = ""
        Dim sVal As String
        Dim iVal As Integer

        Try
            Me.Cursor = Cursors.WaitCursor

            bAllOK = False
            MsgShown = False

            sMsg = ""

            If m_HasRCA Then
                iPortUnique = 3
                iIPAddrUnique = 3
            Else
                iPortUnique = 2
                iIPAddrUnique = 2
            End If

            Dim portInts As List(Of Integer) = New List(Of Integer)
            Dim ipAddrs As List(Of String) = New List(Of String)

            ' The V2 audio and control types are excluded from the in-use checks, so the values
            ' being edited here are not reported as conflicts. CheckRcaCtl is set to the opposite
            ' of m_HasRCA.
            Dim excludeCriteria As DataSupport.AddrCheckParams = New DataSupport.AddrCheckParams()
            excludeCriteria.CheckRcaCtl = Not m_HasRCA
            excludeCriteria.ExcludePortTypes = New List(Of DeviceEnums.NetPortTypes)
            excludeCriteria.ExcludePortTypes.Add(DeviceEnums.NetPortTypes.V2AudioPort)
            excludeCriteria.ExcludePortTypes.Add(DeviceEnums.NetPortTypes.V2CtlPort)
            excludeCriteria.ExcludeAddrTypes = New List(Of DeviceEnums.NetAddrTypes)
            excludeCriteria.ExcludeAddrTypes.Add(DeviceEnums.NetAddrTypes.V2Audio)
            excludeCriteria.ExcludeAddrTypes.Add(DeviceEnums.NetAddrTypes.V2Ctl)

            If sMsg = "" Then
                ' Index 1 is V2 audio and 2 is V2 control; index 3, the RCA control field, is
                ' reached only when iPortUnique is 3.
                For Idx = 1 To iPortUnique
                    Select Case Idx
                        Case 1
                            txtCtl = txtV2AudioPort
                            sDesc = "V2 Audio"
                        Case 2
                            txtCtl = txtV2CtlPort
                            sDesc = "V2 Control"
                        Case 3
                            txtCtl = txtRcaCtlPort
                            sDesc = "RCA Control"
                    End Select

                    If sMsg = "" Then
                        sVal = Trim(txtCtl.Text)
                        If Not ValidPort(sVal) Then
                            sMsg = "The " & sDesc & " Port must be a valid number between " & PORT_MIN & " and " & PORT_MAX & "."
                            cCtrl = txtCtl
                        Else
                            iVal = Val(sVal)
                            ' Writes the parsed number back into the box so the saved text and the
                            ' checked number match; a port typed as "0080" becomes "80".
                            txtCtl.Text = iVal

                            'Do check to make sure entered port is not already in use
                            If dbAccess.Devices_PortInUse(iVal, excludeCriteria) Then
                                sMsg = "The " & sDesc & " Port that was entered is already in use.  Please enter a different port."
                                cCtrl = txtCtl
                            Else
                                ' Values are collected without duplicates, so the count check that
                                ' follows can detect fields that share a value.
                                If Not portInts.Contains(iVal) Then
                                    portInts.Add(iVal)
                                End If
                            End If
                        End If

                        If Len(sMsg) > 0 Then
                            Exit For
                        End If
                    End If
                Next
            End If

            'Check audio and control mcast
            If sMsg = "" Then
                For Idx = 1 To iIPAddrUnique
                    Select Case Idx
                        Case 1
                            txtCtl = txtV2AudioMcast
                            sDesc = "V2 Audio"
                        Case 2
                            txtCtl = txtV2CtlMcast
                            sDesc = "V2 Control"
                        Case 3
                            txtCtl = txtRcaCtlMcast
                            sDesc = "RCA Control"
                    End Select

                    If sMsg = "" Then
                        sVal = Trim(txtCtl.Text)
                        If Not ValidMulticast(sVal) Then
                            sMsg = "A valid " & sDesc & " Multicast Address is required."
                            cCtrl = txtCtl
                        Else
                            ' The address is normalised with FixIP and written back before the
                            ' in-use check, so the database is searched with the same form that
                            ' will be saved.
                            sVal = FixIP(sVal)
                            txtCtl.Text = sVal

                            'Do check to make sure entered Multicast Addr not already in use
                            If dbAccess.Devices_MulticastAddrInUse(sVal, excludeCriteria) Then
                                sMsg = "The " & sDesc & " Multicast Address that was entered is already in use.  Please enter a different address."
                                cCtrl = txtCtl
                            Else
                                If Not ipAddrs.Contains(sVal) Then
                                    ipAddrs.Add(sVal)
                                End If
                            End If
                        End If

                        If Len(sMsg) > 0 Then
                            Exit For
                        End If
                    End If

                Next
            End If

            If sMsg = "" Then
                ' Equal fields collapse into one list entry. For example, audio and control ports
                ' both set to 5000 give a count of 1 against the expected 2, so this message is
                ' shown.
                If portInts.Count <> iPortUnique Then
                    sMsg = "Please enter unique values for all required ports."
                End If
            End If

            If sMsg = "" Then
                If ipAddrs.Count <> iIPAddrUnique Then
                    sMsg = "Please enter unique values for all multicast addresses."
                End If
            End If

            'Check TOSBits
            If sMsg = "" Then
                If cboTOSBits.SelectedItem Is Nothing Then
                    sMsg = "A valid value must be selected for the DSCP setting."
                    cCtrl = cboTOSBits
                Else
                    iVal = DirectCast(cboTOSBits.SelectedItem, clsItemForList).ItemVal
                    ' Accepts only values in the range 0 to 255.
                    If iVal < 0 Or iVal > 255 Then
                        sMsg = "A valid value must be selected for the DSCP setting."
                        cCtrl = cboTOSBits
                    End If
                End If
            End If

            If sMsg = "" Then
                bAllOK = True
            Else
                MsgShown = True
                ' The wait cursor is reset before the message box so the user is not shown a busy
                ' cursor while the dialog waits.
                Me.Cursor = Cursors.Default
                'UPGRADE_WARNING: Couldn't resolve default property of object MsgBox(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                MsgBox(sMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                If Not cCtrl Is Nothing Then
                    ' Focus is set only on enabled controls, because a disabled control cannot
                    ' take focus.
                    If cCtrl.Enabled Then
                        cCtrl.Focus()
                    End If
                End If
            End If

            VerifyData = bAllOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' If an exception occurs, bAllOK still holds its initial False unless every check had
            ' already passed.
            VerifyData = bAllOK

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

End Class
