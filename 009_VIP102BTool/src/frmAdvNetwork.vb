Option Strict Off
Option Explicit On
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipShell
Imports VoipDeviceInfo.DeviceSupport
''' <summary>
''' Dialog for one device, keyed by MacNum, that edits its advanced network settings and subnet
''' broadcast list and saves both in one transaction.
''' </summary>
Friend Class frmAdvNetwork
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Must be set through MacNum before the form loads, since Load reads both tables with it and
	''' SaveData writes every record under it.
	''' </summary>
	Private m_MacNum As String          'Mac address to use for all of the databsse calls
	Private m_MainChanged As Boolean    'Flags if any of the general settings have changed
	Private m_BroadChanged As Boolean   'Flags if the subnet broadcast address list has changed
	
	Private Sub frmAdvNetwork_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Try
			'------------------------------------------------------------------------------------------
			'Set the icon for the form.
			'------------------------------------------------------------------------------------------
			Me.Icon = My.Resources.BoxGray
			
			'List the multi control options
			cboMultiCtl.Items.Clear()
            cboMultiCtl.Items.Add(New clsItemForStrList("UNICAST", "Unicast"))
            cboMultiCtl.Items.Add(New clsItemForStrList("BROADCAST", "Broadcast"))
            cboMultiCtl.Items.Add(New clsItemForStrList("MULTICAST", "Multicast"))
            cboMultiCtl.Items.Add(New clsItemForStrList("MULTIBROAD", "Multicast and Broadcast"))

            'Make sure something is selected
            cboMultiCtl.SelectedIndex = 0
			
			'populate the form with the data
			If Not LoadData() Then
				MsgBox("The Advanced Network Settings could not be read at this time.", _
					MsgBoxStyle.Exclamation, "Data Error")
				cmdOK.Enabled = False
			End If
			
		Catch ex As Exception
			
			Trace.WriteLine(ex.ToString)
			
		Finally
			
			'Clear flags
            m_MainChanged = False
            ' These are cleared after loading because setting SelectedIndex and filling the check
            ' boxes fire SetMainChanged, which would otherwise mark untouched settings as changed.
            m_BroadChanged = False
			
		End Try
	End Sub
	
	
	Public Property MacNum() As String
		Get
			MacNum = m_MacNum
		End Get
		Set(ByVal value As String)
			m_MacNum = value
		End Set
	End Property
	
    ''' <summary>
    ''' Adds the typed address to the list after checking the 20-item limit, format, defined address
    ''' and duplicates; any failed check leaves the text box as it is.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click

        Dim strAddr As String

        Try


            'get the value entered on screen
            strAddr = Trim(txtBroadAddr.Text)

            'verify that an item was entered
            If Len(strAddr) = 0 Then Exit Sub

            'Verify that we haven't reached the max...

			If (lbBroadAddr.Items.Count >= 20) Then
				' This limit must stay in step with the 20 used in SetButtonStates.
				MsgBox("A max of " & 20 & " subnet broadcast addresses can be used.", MsgBoxStyle.Exclamation, "Max Reached")
				Exit Sub
			End If

            'Make sure that it looks like an ip address
            If Not (ValidIPString(strAddr, True)) Then
                MsgBox("The entered value is not a valid subnet broadcast address.", _
                    MsgBoxStyle.Exclamation, "Invalid Data")
                txtBroadAddr.Focus()
                Exit Sub
            End If

            'Fix it up
			strAddr = FixIP(strAddr)
			' The duplicate check below compares against this rewritten form, and it stays in the
			' box if a later check fails.
			txtBroadAddr.Text = strAddr

            'Check for ambiguous address
            If Not (VoipDeviceInfo.DeviceSupport.IsDefinedAddress(strAddr)) Then
                MsgBox("The entered value is not a valid subnet broadcast address.", _
                MsgBoxStyle.Exclamation, "Invalid Data")
                txtBroadAddr.Focus()
                Exit Sub
            End If

            'Verify that it isn't already on the list...
            If (lbBroadAddr.Items.Contains(strAddr)) Then
                MsgBox("The entered subnet broadcast address is already present in this device.", _
                        MsgBoxStyle.Exclamation, "Duplicate Address")
                txtBroadAddr.Focus()
                Exit Sub
            End If


            'Ok to add it
            lbBroadAddr.Items.Add(strAddr)
            ' The flag makes SaveData replace the device's whole subnet list, not just this entry.
            m_BroadChanged = True

            'Update the button states
            SetButtonStates()

            'Clear out the text box
            txtBroadAddr.Text = ""

            'Update the focus
            If txtBroadAddr.Enabled Then txtBroadAddr.Focus()

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try
    End Sub
	
	
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.Close()

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try
    End Sub
	
    ''' <summary>
    ''' Removes the selected address and moves the selection to the nearest remaining item.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        Dim inx As Integer

        Try

            'Get the index to be deleted
            inx = lbBroadAddr.SelectedIndex

            'verify that its valid
            If inx < 0 Then Exit Sub

            'remove it and set the tag for a database update
            lbBroadAddr.Items.RemoveAt(inx)
            m_BroadChanged = True

            'Update the button states
            SetButtonStates()

            'Update the focus
            If lbBroadAddr.Items.Count > 0 Then
                ' After removing the last item, inx equals the new count, so the item before it is
                ' selected; e.g. with 3 items, deleting index 2 leaves 2 items and selects index
                ' 1.
                If inx = lbBroadAddr.Items.Count Then
                    lbBroadAddr.SelectedIndex = inx - 1
                Else
                    lbBroadAddr.SelectedIndex = inx
                End If
            End If


        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try
    End Sub

    ''' <summary>
    ''' Saves only when the entry box is empty, so an address typed but not added never gets lost
    ''' silently.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim vUserResp As MsgBoxResult   'user response to windows...

        Try

            'Check if there is anything in the subnet entry box...
            If Trim(txtBroadAddr.Text).Length > 0 Then

                'Ask the user what to do...
                vUserResp = MsgBox("Add the entered Subnet Broadcast Address before continuing?", _
                    MsgBoxStyle.Question Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.OkCancel, _
                    "Add Address")

                ' A rejected add leaves text in the box, so the save below is skipped and the
                ' dialog stays open.
                Select Case vUserResp

                    Case MsgBoxResult.Yes
                        cmdAdd_Click(cmdAdd, New System.EventArgs())

                    Case MsgBoxResult.No
                        txtBroadAddr.Text = ""

                End Select
            End If

            'Save the data
            If Trim(txtBroadAddr.Text).Length = 0 Then

                'now really save the data
                If (Not (SaveData())) Then
                    MsgBox("The Advanced Network Settings could not be saved at this time.", _
                        MsgBoxStyle.Exclamation, "Data Error")
                Else
                    'All done
                    Me.Close()
                End If

            End If
       

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try
    End Sub

    Private Sub lbBroadAddr_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles lbBroadAddr.KeyDown
        Try

            'Process the delete request if that is what's being asked
            If eventArgs.KeyCode = Keys.Delete Then
                ' Going through the Enabled check keeps the keyboard under the same rules as the
                ' button.
                If (cmdDelete.Enabled) Then cmdDelete_Click(cmdDelete, New System.EventArgs())
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try
    End Sub
	
	
    Private Sub txtBroadAddr_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtBroadAddr.KeyDown
        Try

            'process the enter event
            If eventArgs.KeyCode = Keys.Enter Then
                ' Enter adds only while the list is below 20 entries, the same as the Add button.
                If (cmdAdd.Enabled) Then cmdAdd_Click(cmdAdd, New System.EventArgs())
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try
    End Sub

    Private Sub txtBroadAddr_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtBroadAddr.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)

            'Make sure only IP address characters can be entered in this text box
            Call Allow_IPDigits_Only(KeyAscii)

            ' A zero KeyAscii after the call means the character is not allowed, so it is kept out
            ' of the box.
            If KeyAscii = 0 Then eventArgs.Handled = True

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)
            ' On an error the key is thrown away, not let through.
            eventArgs.Handled = True

        End Try
    End Sub

    ''' <summary>
    ''' Any change to the combo or either check box rewrites the whole settings record at save time.
    ''' </summary>
    Private Sub SetMainChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkBroadcastArps.CheckedChanged, chkMulticastArps.CheckedChanged, cboMultiCtl.SelectedIndexChanged
        Try

            m_MainChanged = True

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try
    End Sub
	
	
	'********************************************************************************
	'Handles filling in the data from the database into the display screen
	'********************************************************************************
	'Inputs     : None
	'Returns    : True if success, false otherwise
	'***************************************************************************
	Private Function LoadData() As Boolean

        Dim AdvNetwork As dbAdvNetwork = Nothing

		Dim rsBroadSubnets As List(Of VoipDataAccess.DataItems.dbBroadSubnet) = Nothing
		
		Dim iInx As Integer             'Loop Counter
		Dim bSuccess As Boolean         'Return Value...
		
		Try
			
			' A device without a settings record (a sample device, say) shows the defaults, and
			' AdvNetwork_Update adds the record on save; the result is False if the subnet list fails.
			bSuccess = True
			     
            'Read in the settings
            If Not dbAccess.AdvNetwork_GetItem(AdvNetwork, m_MacNum) Then

                'no record yet: the defaults stay

            Else

                'Located...
                SelectStrComboByValue(cboMultiCtl, AdvNetwork.MultiCtlMethod)
                chkMulticastArps.Checked = AdvNetwork.MulticastArps
                chkBroadcastArps.Checked = AdvNetwork.SubnetArps

            End If

            ' Cleared before the read so a failed read shows an empty list, not one left over from
            ' before.
            lbBroadAddr.Items.Clear()

            If Not (dbAccess.BroadSubnets_GetRecs(rsBroadSubnets, m_MacNum)) Then

                bSuccess = False

            Else
                
                'Fill in the box, if there is something present

                If Not (rsBroadSubnets Is Nothing) Then
                    If rsBroadSubnets.Count > 0 Then
                        For iInx = 0 To rsBroadSubnets.Count - 1
                            lbBroadAddr.Items.Add(rsBroadSubnets(iInx).BroadAddr)
                        Next
                    End If
                End If

            End If
	
		
		'=================================================================
			
			'Success
			LoadData = bSuccess
			
			
		Catch ex As Exception
			
			Trace.WriteLine(ex.ToString)
			LoadData = False
			
		Finally
			
			'Clear flags.  Used when data is written into the box
			m_MainChanged = False
			m_BroadChanged = False
			
			
			'Update the button states
			SetButtonStates()
			
		End Try
		
	End Function


	
	'********************************************************************************
	'Handles writing data from the form into the database.
	'********************************************************************************
	'Inputs     : None
	'Returns    : True if success, false otherwise
	'***************************************************************************
	Private Function SaveData() As Boolean
		
		Dim rsDelete As Boolean
		
		Dim strErr As String = "" 'error locator
	
        Dim NewAdvNetwork As dbAdvNetwork = Nothing
		
        Dim NewBroadItem As dbBroadSubnet = Nothing

        Dim NewBroadItems As List(Of dbBroadSubnet) = Nothing
		
		Dim Item As String              'object from the list box
		Dim iLoc As Integer             'index for use in walking through the listbox
		Dim bSuccess As Boolean         'set false at first error... 
		
		
		' When neither flag is set, no database call is made and True is returned, so OK just
		' closes the dialog.
		Try
			
			'Set the defaults...
			bSuccess = True
			
			'Show the workin on it cursor...
			Me.Cursor = Cursors.WaitCursor
			
			
			' Created even when unused, so BroadSubnets_Add never gets Nothing.
			NewBroadItems = New List(Of dbBroadSubnet)
			
			'==============================================================
			'Set up the records to be saved
			'==============================================================
			
			'Create the network settings record if needed
            If m_MainChanged Then

                'Create it
                NewAdvNetwork = New dbAdvNetwork()
                NewAdvNetwork.MacNum = m_MacNum
                NewAdvNetwork.MultiCtlMethod = CType(cboMultiCtl.SelectedItem, clsItemForStrList).ItemVal
                NewAdvNetwork.MulticastArps = chkMulticastArps.Checked
                NewAdvNetwork.SubnetArps = chkBroadcastArps.Checked

            End If

		
			'Create the Broadsubnet records if needed
			If m_BroadChanged Then
				If lbBroadAddr.Items.Count > 0 Then
					
					'Create the records to insert.
					'   This will be done by loading them all,
					'   then telling the database function to do a delete/insert

                    For iLoc = 0 To lbBroadAddr.Items.Count - 1

                        'Grab the info
                        Item = lbBroadAddr.Items(iLoc)

                        'Create the new record
                        NewBroadItem = New dbBroadSubnet()

                        NewBroadItem.MacNum = MacNum
                        NewBroadItem.BroadAddr = Item
                        ' The sequence comes from the address alone, not its place in the list.
                        NewBroadItem.SeqNum = BuildIPSeq(Item)

                        'Save the item 
                        NewBroadItems.Add(NewBroadItem)

                    Next
				End If
			End If

			    
		
			'===============================================================
			'Save the data
			'===============================================================
			
            'Check to see if there is anyyhing to change
            If (m_MainChanged Or m_BroadChanged) Then

                'Attempt to begin the transaction
                If Not dbAccess.Transaction_Begin(strErr) Then

                    ' A failed begin skips every write; False is returned and the dialog stays
                    ' open.
                    bSuccess = False

                Else

                    '------------------------------------------------------
                    'Save the Data
                    '-----------------------------------------------------
                    If (m_MainChanged And bSuccess) Then
                        ' NewAdvNetwork is only built when m_MainChanged is set, so this same flag
                        ' must guard its use.
                        If Not (dbAccess.AdvNetwork_Update(NewAdvNetwork)) Then
                            bSuccess = False
                        End If
                    End If

                    ' The list is replaced by a delete then an add inside the transaction, so a
                    ' failure in either leaves the old list in place after rollback. When the user
                    ' emptied the list, NewBroadItems is empty and only the delete changes the
                    ' stored rows.
                    If (m_BroadChanged And bSuccess) Then
                        If Not (dbAccess.BroadSubnets_Delete(m_MacNum, rsDelete)) Then
                            bSuccess = False
                        ElseIf Not (dbAccess.BroadSubnets_Add(NewBroadItems)) Then
                            bSuccess = False
                        End If
                    End If

                    '---------------------------------------------------------------------
                    ' Flag db updates are required.
                    '---------------------------------------------------------------------
                    If bSuccess Then

                        ' The update-required mark is part of the same transaction, so it is
                        ' rolled back with the settings if anything fails; the main form is told
                        ' only after the commit succeeds.
                        If Not (dbAccess.Boxes_SetUpdateRequired(True, m_MacNum)) Then
                            bSuccess = False
                        End If
                    End If

                    '======================================================================
                    'Process the commit/rollback request...
                    '======================================================================

                    If Not (bSuccess) Then

                        'roll back the transaction
                        dbAccess.Transaction_Rollback()

                    ElseIf Not (dbAccess.Transaction_Commit()) Then

                        'flag a failure
                        bSuccess = False

                    Else

                        'All ok...
                        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)

                    End If

                End If
            End If
  
			
			'=====================================================================
			' Finished - get out
			'=====================================================================
			
			'Successful exit
			SaveData = bSuccess
			
		Catch exp As Exception
			
			bSuccess = False
			
			'make sure the transaction is rolled back
			Call dbAccess.Transaction_Rollback(strErr)
			
			Trace.WriteLine(exp.ToString)
			SaveData = False
			
		Finally
			'MAKE SURE the cursor is restored!
			Me.Cursor = Cursors.Default
			
		End Try
		
	End Function

    '****************************************************************************************
    'Handles enabling and disabling the buttons as needed...
    '****************************************************************************************
    'Inputs     : NONE
    'Returns    : NONE
    '****************************************************************************************
    Private Sub SetButtonStates()

        Try

            'Configure the delete button for the subnet broadcast address list
            If lbBroadAddr.Items.Count = 0 Then
                cmdDelete.Enabled = False
            Else
                cmdDelete.Enabled = True
            End If

            'Configure the address entry items
            If lbBroadAddr.Items.Count = 20 Then
                ' At 20 entries the entry box is disabled and cleared, so OK never prompts about
                ' text the user cannot edit.
                cmdAdd.Enabled = False
                txtBroadAddr.Enabled = False
                txtBroadAddr.Text = ""
            Else
                cmdAdd.Enabled = True
                txtBroadAddr.Enabled = True
            End If

        Catch ex As Exception

            Trace.WriteLine(ex.ToString)

        End Try
    End Sub
End Class
