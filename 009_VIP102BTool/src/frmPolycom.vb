Option Strict On
Option Explicit On

Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Friend Class frmPolycom
	Inherits System.Windows.Forms.Form
	
	Private Const BASE_NAME As String = "Polycom Group {0}"
	
	''' <summary>
	''' These fields are shared by all instances, so a reopened form returns to the last channel of
	''' the same device.
	''' </summary>
	Private Shared m_LastMacNum As String = ""
	Private Shared m_LastChannel As Integer = 0
	
	Private m_MacNum As String
	Private m_ChannelNum As Integer
	Private m_OrigButtonTop As Integer
    Private m_NumChannels As Integer
    Private m_DevType As Integer
    Private m_HasScope As Boolean
    Private m_HasMembers As Boolean
	
	Private m_ListTracker As clsListItemTracker
    Private m_Scaler As New GuiScaler()
	Private m_IgnoreClicks As Boolean
    Private m_InfoChanged As Boolean
    Private m_GroupsChanged As Boolean

    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
		Try
			MyBase.ScaleControl(factor, specified)
			m_Scaler.AdjustCurrentFactor(factor)
			' Images are swapped after scaling, so the large or small set follows the current
			' factor.
			SetupButtonImages()
		Catch excep As Exception
        System.Diagnostics.Trace.WriteLine(excep.ToString)
		End Try
	End Sub

    Private Sub frmPolycom_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            ' Clicks are ignored for the whole load and re-enabled in Finally even if loading
            ' fails.
            m_IgnoreClicks = True
            m_DevType = -1
            m_NumChannels = 0
            m_HasScope = False
            m_HasMembers = False
            m_OrigButtonTop = PanelButtons.Top
            m_ListTracker = New clsListItemTracker(lv1)
            SetChangedState(False)
            SetupControls()
            LoadData(True)
        Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

	Public Shared Sub SetLastChannel(ByVal Mac As String, ByVal Channel As Integer)
		Try
			m_LastMacNum = Mac
			m_LastChannel = Channel
		Catch excep As Exception
      System.Diagnostics.Trace.WriteLine(excep.ToString)
		End Try
	End Sub

	Private Sub SynchLastChannel()
		Try
			' The shared last device and channel are passed on to frmGroupsBox.SetLastChannel.
			frmGroupsBox.SetLastChannel(m_LastMacNum, m_LastChannel)
		Catch excep As Exception
      System.Diagnostics.Trace.WriteLine(excep.ToString)
		End Try
	End Sub

	Public Property MacNum() As String
		Get
			'** Mac address for device
			MacNum = m_MacNum
		End Get
		Set(ByVal Value As String)
			'** Mac address
			m_MacNum = Value
		End Set
	End Property

	Private Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApply.Click
		Try
			'** Save any changes
			ApplyChanges()
		Catch excep As Exception
      System.Diagnostics.Trace.WriteLine(excep.ToString)
		End Try
	End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Try
            LoadData(False)
        Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
        End Try
    End Sub

	Private Sub cmdCopy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCopy.Click
		Try
			'** Save any changes
			If ApplyChanges Then
				Me.Cursor = Cursors.WaitCursor
				
				'** Display the copy settings form
				Dim frmC As New frmCopySettings
				frmC.CopyType = frmCopySettings.CopyTypes.CopyPolycom
				frmC.MacNum = m_MacNum
				frmC.ItemNum = m_ChannelNum
				frmC.ShowDialog()
				frmC.Dispose()
			End If
		Catch excep As Exception
      System.Diagnostics.Trace.WriteLine(excep.ToString)
		Finally
			Me.Cursor = Cursors.Default
		End Try
	End Sub

    Private Sub cmdDefaults_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDefaults.Click
        Try

            ' Setting the text raises FieldChanged, so the defaults take effect only after Apply.
            txtAddr.Text = "224.0.1.116"
            txtPort.Text = CStr(DEF_POLYCOM_PORT)

        Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
        End Try
    End Sub

	Private Sub cmdAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAll.Click
		Try
			' This is skipped when every item is already checked, so no ItemChecked events mark
			' the form changed.
			If (lv1.CheckedItems.Count <> lv1.Items.Count) Then
				Try
					lv1.BeginUpdate()	'** Don't allow the listview to redraw itself until we say so
					
					'** Loop through available groups
					For Each lvItem As System.Windows.Forms.ListViewItem In lv1.Items
						ToggleItemCheck(lvItem, True)
					Next lvItem 
				Catch excep As Exception
                    System.Diagnostics.Trace.WriteLine(excep.ToString)
				Finally
					'** Allow the listview to redraw itself again
					lv1.EndUpdate()
				End Try
			End If
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
		End Try
	End Sub
	
	Private Sub cmdNone_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNone.Click
		Try
			If (lv1.CheckedItems.Count > 0) Then
				Try
					lv1.BeginUpdate()	'** Don't allow the listview to redraw itself until we say so
					
					'** Loop through available groups
					For Each lvItem As System.Windows.Forms.ListViewItem In lv1.Items
						ToggleItemCheck(lvItem, False)
					Next lvItem 
				Catch excep As Exception
                    System.Diagnostics.Trace.WriteLine(excep.ToString)
				Finally
					'** Allow the listview to redraw itself again
					lv1.EndUpdate()
				End Try
			End If
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
		End Try
	End Sub
	
	Private Sub cmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
		Try
			'** Get the current index
			Dim Index As Integer = cboChannel.SelectedIndex
			
			'** Increment the index if we can
			If (Index < (cboChannel.Items.Count - 1)) Then
				cboChannel.SelectedIndex = (Index + 1)
			End If
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
		End Try
	End Sub
	
	Private Sub cmdPrevious_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrevious.Click
		Try
			'** Get the current index
			Dim Index As Integer = cboChannel.SelectedIndex
			
			'** Decrement the index if we can
			If (Index > 0) Then
				cboChannel.SelectedIndex = (Index - 1)
			End If
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
		End Try
	End Sub
	
	Private Sub cboChannel_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboChannel.SelectedIndexChanged
		Dim ForceReturn As Boolean
		Dim CanChannelChange As Boolean
		Dim OrigChannel As Integer
		Dim SavedDataRestored As Boolean
		
		Try
			
			'** Don't switch the currently selected channel if
			'** true unless data has been saved or user has
			'** decided to continue without saving changes
			CanChannelChange = True
			
			'** Backup the original channel so that we can switch back to it
			'** if requested by the user or if data cannot be saved for some
			'** reason
			SavedDataRestored = False
			OrigChannel = m_ChannelNum
			
			'** Save the currently shown data if we aren't loading the form
			'** initially or changing channels via NEXT/PREV buttons
			If (Not m_IgnoreClicks) Then
				
				'** If save fails, allow user to force new selection and discard data
				If Not SaveData(ForceReturn) Then
					' ForceReturn is SaveData's MsgShown flag. True means a message was already
					' shown or the user declined, so the form stays on the old channel without
					' asking again. False means the save failed silently, so the user is asked.
					If ForceReturn Then
						'** Do not allow channel change if user chooses not to force it
						CanChannelChange = False
					Else
						'** Mark restoration of saved data if user forces channel change
						SavedDataRestored = True
						
						'** Ask if user would like to force channel change
						If (MsgBox("The data for Channel " & (OrigChannel + 1) & " could not be saved.  Do you want to continue?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Data Error") <> MsgBoxResult.Yes) Then
							CanChannelChange = False
						End If
					End If
				End If
				
				'** If user chooses not to change data channel, then
				'** try to reselect original channel
				If (Not CanChannelChange) Then
					Dim IgnoringClicks As Boolean
					
					Try
						'** Backup current state of ignoring selected etc. changes
						IgnoringClicks = m_IgnoreClicks
						' Clicks are ignored while reselecting, so the nested SelectedIndexChanged
						' call only records the channel and does not save or load again.
						m_IgnoreClicks = True
						
						'** Attempt to reselect original channel
						If Not modUtility.SelectComboByValue(cboChannel, OrigChannel) Then
							'** Keep the new selection since the original cannot be restored
							CanChannelChange = True

							'** Issue message if data has been restored (re-loaded) and
							'** we are unable to reset channel combo selection
							If SavedDataRestored Then
								MsgBox("Unable to restore the previously selected channel at this time.", MsgBoxStyle.Exclamation, "Data Error")
							End If
						End If
					Catch excep As Exception
                        System.Diagnostics.Trace.WriteLine(excep.ToString)
					Finally
						'** Restore original state of ignoring selected etc. changes
						m_IgnoreClicks = IgnoringClicks
					End Try
				End If
				
			End If
			
			'** Update the item index and flag value
			m_ChannelNum = GetSelectedChannel
			' This runs even while clicks are ignored, so channel changes made by the loaders
			' still update m_ChannelNum and the shared last channel.
			m_LastChannel = m_ChannelNum
			SynchLastChannel()
			
			'** Load member information
			If Not m_IgnoreClicks And CanChannelChange Then
				' Memberships are reloaded only for a user-driven change that was allowed. Loaders
				' reload them themselves.
				If SavedDataRestored Then
					LoadData(False)
				Else
					LoadGroupSettings(True)
				End If
			End If
			
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
		Finally
			'** Update button states
			SetNavButtonStates()
		End Try
	End Sub
	
	Private Sub lv1_ItemChecked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lv1.ItemChecked
		Try
			'** Update state if channel is selected and not ignoring updates
			If (Not m_IgnoreClicks) Then
				' A check made with no channel selected is not recorded as a change.
				If (m_ChannelNum >= 0) Then
                    SetChangedState(True)
                    m_GroupsChanged = True
				End If
			End If
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
		End Try
	End Sub

	Private Sub FieldChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAddr.TextChanged, txtPort.TextChanged
		Try
			If (Not m_IgnoreClicks) Then
				SetChangedState(True)
			End If
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
		End Try
	End Sub

    Private Sub HandleKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmdNext.KeyDown, cmdPrevious.KeyDown, cmdNone.KeyDown, cmdAll.KeyDown, cboChannel.KeyDown, lv1.KeyDown
        Try
            ' PageUp and PageDown step through channels from any of these controls, and each step
            ' goes through the save prompt. Handled stops the list or combo from also scrolling.
            If ((e.KeyCode = Keys.PageUp Or e.KeyCode = Keys.PageDown)) Then
                Dim xInd As Integer = cboChannel.SelectedIndex
                If (e.KeyCode = Keys.PageUp) Then
                    If (xInd > 0) Then
                        cboChannel.SelectedIndex = xInd - 1
                    End If
                Else
                    If (xInd < (cboChannel.Items.Count - 1)) Then
                        cboChannel.SelectedIndex = xInd + 1
                    End If
                End If
                e.Handled = True
            End If
        Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
        End Try
    End Sub
	
	Private Sub pbWarning_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles pbWarning.Click
		Try
			'** Get the ToolTip text
			Dim sTip As String = ToolTip1.GetToolTip(pbWarning)
			
			'** Show the ToolTip if it exists
			If ((Not sTip Is Nothing) AndAlso (sTip.Length > 0)) Then ToolTip1.Show(sTip, pbWarning)
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
		End Try
	End Sub

	Private Sub txtAddr_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAddr.KeyPress
		Try
			'** Allow only digits and periods (on macintosh, could be different key)
			Dim KeyAscii As Integer = AscW(e.KeyChar)
			modUtility.Allow_IPDigits_Only(KeyAscii)
			' The helper sets KeyAscii to 0 for a rejected key, and the key is then swallowed. On
			' an error the key is also swallowed.
			If KeyAscii = 0 Then e.Handled = True
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
			e.Handled = True
		End Try
	End Sub
	
	Private Sub txtPort_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtPort.KeyPress
		Try
			'** Allow only digits
			Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)
			modUtility.Allow_Digits_Only(KeyAscii)
			If (KeyAscii = 0) Then eventArgs.Handled = True
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
			eventArgs.Handled = True
		End Try
	End Sub


	Private Function ApplyChanges() As Boolean
		Dim DataSaved As Boolean
		Dim MsgShown As Boolean
		
		Try
			'** If no errors, then save to database
			DataSaved = SaveData(MsgShown)
			
			'** Notify user that save cannot be performed at this time
			If Not DataSaved And Not MsgShown Then
				MsgBox("Modified Polycom settings could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
			End If
			
			'** Success
			ApplyChanges = DataSaved
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
			ApplyChanges = DataSaved
		End Try
	End Function

	Private Function CanSaveGroups() As Boolean
		Dim mResult As Boolean
		
		Try
            ' Memberships are written only after a check changed, on a device with group members,
            ' and with a channel selected.
            If (m_GroupsChanged And Me.m_HasMembers AndAlso (lv1.Items.Count > 0)) Then
				If ((m_ChannelNum >= 0) And (m_NumChannels > 0)) Then
					mResult = True
				End If
			End If
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
		End Try
		
		CanSaveGroups = mResult
	End Function

	Private Function GetGroupPriority(ByVal GroupNum As Integer) As Integer
		Dim mResult As Integer

		Try
			mResult = 10
			
			Select Case GroupNum
				Case 24
					mResult = 30
					
				Case 25
					mResult = 50

				Case Else
					mResult = 10
			End Select
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
		End Try
		
		GetGroupPriority = mResult
	End Function
	
	Private Function GetSelectedChannel() As Integer
		Dim mResult As Integer
		
		Try
			'** Default to invalid channel
			mResult = -1
			
			'** Get the selected channel
			If Not (cboChannel.SelectedItem Is Nothing) Then
				' The result is the channel number stored in the item, not the combo index, or -1
				' when nothing is selected.
				mResult = CType(cboChannel.SelectedItem, clsItemForList).ItemVal
			End If
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
			mResult = -1
		End Try
		
		GetSelectedChannel = mResult
	End Function

	Public Function LoadData(ByVal InitForDevice As Boolean) As Boolean
		Dim mIgnoreClicks As Boolean
		Dim mResult As Boolean
		Dim BoxInfo As dbBox
		
		Try
			BoxInfo = Nothing
			mResult = True
			' The previous ignore state is restored rather than cleared, so a loader that is
			' already ignoring clicks stays that way.
			mIgnoreClicks = m_IgnoreClicks
			
			'** Block updates to listview
			m_IgnoreClicks = True
			lv1.BeginUpdate()
			
			' True rebuilds the device info, channel list and group list. False, used by Cancel,
			' only reloads the stored values and discards edits.
			If (InitForDevice) Then
				
				'** Get the device record to get access ports
				If Not dbAccess.Boxes_GetItem(BoxInfo, m_MacNum) Then
					' A missing device record clears the device info, so the channel and group
					' lists come out empty.
					mResult = False
					
					'** Reset related variables
					m_DevType = -1
					m_NumChannels = 0
					m_HasScope = False
					m_HasMembers = False
				Else
                    Dim mVersion As Version = BoxInfo.GetVersion()
                    m_DevType = BoxInfo.DevType
                    m_NumChannels = BoxInfo.Channels
                    m_HasScope = DEVINFO(m_DevType).ScopeDefs.HasFeature(mVersion)
                    m_HasMembers = DEVINFO(m_DevType).GroupMembers.HasFeature(mVersion)
                End If

				'** Initialize channel combo and setup form state
				If Not SetupChannelList() Then mResult = False
				
				'** Initialize group listview
				If Not SetAvailableGroups() Then mResult = False
				
			End If
			
			'** Load settings related to the Polycom feature
            If Not LoadMainSettings() Then mResult = False

			'** Load settings related to groups membership
            If Not LoadGroupSettings(False) Then mResult = False

			'** Success
			LoadData = mResult
			
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
			LoadData = False
		Finally
			'** Reset changed flag
			SetChangedState(False)

            ' This must run after SetupChannelList. That method compares m_LastMacNum with
            ' m_MacNum to decide whether the remembered channel belongs to this device.
            m_LastMacNum = m_MacNum
			Me.SynchLastChannel()
			m_IgnoreClicks = mIgnoreClicks
			lv1.EndUpdate()
		End Try
	End Function

    Private Function LoadGroupSettings(ByVal BlockUpdates As Boolean) As Boolean
        Dim bIgnoreClicks As Boolean
        Dim bSuccess As Boolean
        Dim GroupID As String
        Dim hLV As System.Windows.Forms.ListViewItem
        Dim recList As Dictionary(Of String, dbGroupMember)
        Dim rsMem As dbGroupMember

        Try
            recList = Nothing
            bSuccess = True

            '** Block updates to listview
            bIgnoreClicks = m_IgnoreClicks
            m_IgnoreClicks = True
            If (BlockUpdates) Then lv1.BeginUpdate()

            ' All checks are cleared first, so groups without a member record show unchecked.
            ' Member records for codes not in the list are ignored.
            If (lv1.Items.Count > 0) Then
                '** Clear the current check settings
                For Each hLV In lv1.Items
                    hLV.Checked = False
                Next hLV

                If (Me.m_HasMembers) Then
                    '** Load limit settings for the current group or all groups
                    If Not dbAccess.GroupMemList_GetLoadedByBox(m_MacNum, recList) Then
                        bSuccess = False
                    ElseIf recList.Count > 0 And m_ChannelNum >= 0 Then
                        '** Loop through the set of limit records setting each flag
                        Dim rec As KeyValuePair(Of String, dbGroupMember)
                        For Each rec In recList
                            rsMem = rec.Value
                            GroupID = rsMem.GroupID
                            If rsMem.IsMember(m_ChannelNum) Then
                                hLV = m_ListTracker.GetItem(GroupID)
                                If (Not hLV Is Nothing) Then hLV.Checked = True
                            End If
                        Next rec
                    End If
                End If
            End If

            LoadGroupSettings = bSuccess

        Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
            LoadGroupSettings = False
        Finally
            '** Reset changed flag
            SetChangedState(False)

            If BlockUpdates Then lv1.EndUpdate()
            m_IgnoreClicks = bIgnoreClicks
        End Try

    End Function

    Private Function LoadMainSettings() As Boolean
        Dim bSuccess As Boolean
        Dim rsRec As dbPolycom = Nothing

        Try
            bSuccess = True

            '** Get the info to load
            If Not dbAccess.Polycom_GetItem(m_MacNum, rsRec) Then
                ' When no record exists, the defaults are shown but the method still reports
                ' failure.
                bSuccess = False

                '** Use default settings
                rsRec = New dbPolycom()
                InitDefaults(rsRec)
                rsRec.MacNum = Me.m_MacNum

            End If

            '** Display info
            With rsRec
                txtAddr.Text = .PolyMCast
                txtPort.Text = CStr(.PolyPort)
            End With

            LoadMainSettings = bSuccess

        Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
            LoadMainSettings = False
        End Try

    End Function

	Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
		Dim mResult As Boolean
		Dim mSuccess As Boolean
		Dim trans_key As String = ""
		Dim PlyAddr As String
		Dim PlyPort As Integer
		Dim PlyUpdate As Boolean
        Dim lv As System.Windows.Forms.ListViewItem
        Dim ChangedMacs As List(Of String) = Nothing
        Dim AddedGroups As List(Of String) = Nothing
        Dim GroupRecs As Dictionary(Of String, dbGroup) = Nothing
        Dim bConflicts As Boolean

		Try
			mResult = False
			MsgShown = False
			mSuccess = True
			
			'** Don't bother if info hasn't changed
			If (Not m_InfoChanged) Then
				' With nothing changed, this returns success without touching the database.
				mResult = True

			'** Verify data
			ElseIf Not VerifyData(MsgShown) Then
				mSuccess = False

			Else
                '** Get the groups to restrict if groups changed
                If (Me.CanSaveGroups) Then
                    If Not dbAccess.Groups_GetByBox(m_MacNum, GroupRecs) Then
                        mSuccess = False
                    End If
                End If

                '** Warn the user about any new groups with conflicts if necessary
                If Not VerifyNewGroups(GroupRecs, MsgShown) Then
                    mSuccess = False
                Else

                    Me.Cursor = Cursors.WaitCursor

                    '** Set up the field values
                    PlyAddr = txtAddr.Text
                    ' VerifyData has already rewritten txtPort as a plain integer, so CInt
                    ' receives the normalized text.
                    PlyPort = CInt(txtPort.Text)

                    '** Begin the database transaction
                    If Not dbAccess.Transaction_Begin(trans_key) Then
                        mSuccess = False
                    Else

                        '** Save Polycom data if group options have not changed
                        '** to an unlimited scope or if no data is loaded (success).
                        If mSuccess Then

                            '** Save the settings record
                            If Not dbAccess.Polycom_SetAddrPort(m_MacNum, PlyAddr, PlyPort, PlyUpdate) Then
                                mSuccess = False
                            Else

                                '** Set the update required flag based on changes
                                If (PlyUpdate) Then
                                    If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then mSuccess = False
                                End If

                            End If
                        End If

                        '** Save changes to group membership
                        If mSuccess Then
                            If Not SaveGroups(GroupRecs, ChangedMacs, AddedGroups) Then
                                mSuccess = False
                            End If
                        End If

                        '** Commit or rollback the transaction
                        If Not mSuccess Then
                            dbAccess.Transaction_Rollback()
                        Else

                            mResult = dbAccess.Transaction_Commit()
                            If mResult Then

                                '** Clear the changed state and flag the changed devices
                                '** as requiring an update.
                                SetChangedState(False)
                                frmMaine.DefInstance.SetListUpdateRequired(True, ChangedMacs)
                                If PlyUpdate Then frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)

                                If Not (AddedGroups Is Nothing) AndAlso (AddedGroups.Count > 0) Then
                                    Dim GroupID As String
                                    For Each GroupID In AddedGroups
                                        lv = m_ListTracker.GetItem(GroupID)
                                        ' Newly created groups lose their gray color now that a
                                        ' record exists.
                                        If Not (lv Is Nothing) Then lv.ForeColor = System.Drawing.SystemColors.WindowText
                                    Next GroupID
                                    ' The conflict scan runs only when groups were created and the
                                    ' main form is not already showing conflicts.
                                    If (Not frmMaine.DefInstance.ShowingConflicts) Then CheckForAllConflicts(Me, True, False, bConflicts)
                                End If

                            End If
                        End If

                    End If

                End If

			End If

			SaveData = mResult
		Catch excep As Exception
			dbAccess.Transaction_Rollback(trans_key)
            System.Diagnostics.Trace.WriteLine(excep.ToString)
			SaveData = mResult
		Finally
			'** Done with cursor
			Me.Cursor = Cursors.Default
		End Try
	End Function

	Private Function SaveGroups(ByVal GroupRecs As Dictionary(Of String, dbGroup), ByRef ChangedMacs As List(Of String), ByRef AddedGroups As List(Of String)) As Boolean
		Dim GroupID As String
		Dim GroupNum As Integer
        Dim bIsMember As Boolean
		Dim bSuccess As Boolean
		Dim bUpdate As Boolean
		Dim bFlagState As Boolean
		Dim rsGroup As dbGroup = Nothing
        Dim rsS_Group As dbSecureGroup = Nothing
		Dim rsMem As dbGroupMember = Nothing
		Dim rsMemNew As dbGroupMember = Nothing
        Dim rsSec As dbSecureSystem = Nothing
        Dim LimitRecs As Dictionary(Of String, dbGroupMember) = Nothing

		Try

			bSuccess = True
			bUpdate = False
            ChangedMacs = New List(Of String)
			AddedGroups = New List(Of String)
			
			'** Do not update if group members are not active
            If CanSaveGroups() Then

                '** Check groups to restrict
                If (GroupRecs Is Nothing) Then
                    bSuccess = False
                Else
                    '** Get the list of additional settings for this Device
                    If Not dbAccess.GroupMemList_GetLoadedByBox(m_MacNum, LimitRecs) Then
                        bSuccess = False
                    Else

                        ' Only items present in lv1 are walked. Groups hidden by
                        ' SetAvailableGroups keep their stored membership untouched.
                        For Each hLV As System.Windows.Forms.ListViewItem In lv1.Items

                            '** Clear current group member records
                            rsMem = Nothing
                            rsMemNew = Nothing

                            '** Clear update flags.  A limit may be defined on a disabled group.
                            bIsMember = False
                            bFlagState = False

                            '** Get group information
                            GroupID = hLV.Name
                            ' Tag holds the list number 1 to 25, and Name holds the group code ID.
                            ' Both are set in SetAvailableGroups.
                            GroupNum = CInt(hLV.Tag)
                            bFlagState = hLV.Checked

                            '** If the new group has been checked
                            '** but cannot be found, add the group
                            If bSuccess Then
                                ' The Polycom condition is raised only for the first new group
                                ' in a save. AddedGroups is still empty at that point, and later
                                ' new groups in the same pass reuse the flags and ChangedMacs it
                                ' already set.
                                If bFlagState AndAlso Not GroupRecs.ContainsKey(GroupID) Then

                                    '** Update the box if necessary
                                    If AddedGroups.Count = 0 AndAlso Not _
                                        dbAccess.Boxes_SetUpdateRequiredForDevCondition( _
                                        DeviceEnums.DevConditionTypes.Polycom, ChangedMacs) Then

                                        bSuccess = False
                                    End If

                                    If bSuccess Then
                                        rsGroup = New dbGroup
                                        rsGroup.MacNum = "00-00-00-00-00-00"
                                        rsGroup.GroupID = GroupID
                                        rsGroup.GroupName = String.Format(frmPolycom.BASE_NAME, GroupNum)
                                        ' GetGroupPriority is given the list number, not the code.
                                        ' List number 24 gets priority 30, 25 gets 50, and all
                                        ' others get 10.
                                        rsGroup.Priority = Me.GetGroupPriority(GroupNum)
                                        If dbAccess.Groups_AddEdit(rsGroup, "") Then
                                            AddedGroups.Add(GroupID)
                                        Else
                                            bSuccess = False
                                        End If
                                    End If

                                    '** If we have modified the security data, update that
                                    '** table after we've changed the main group table
                                    '** to avoid removal of the new sec_group record
                                    '** from the referential integrity constraint
                                    If (bSuccess AndAlso (rsSec Is Nothing) AndAlso Not dbAccess.SecureSystem_GetItem(rsSec)) Then
                                        bSuccess = False
                                    End If

                                    ' rsSec is read at most once per save and reused for every
                                    ' later new group. If the read fails or returns nothing, the
                                    ' whole save fails and the transaction is rolled back.
                                    If (bSuccess) Then
                                        If (rsSec Is Nothing) Then
                                            bSuccess = False
                                        ElseIf (rsSec.UseSecurity) Then

                                            '** Create a new secure group to match the
                                            If (bSuccess) Then
                                                rsS_Group = New dbSecureGroup
                                                rsS_Group.GroupID = GroupID
                                                rsS_Group.SuperDest = rsSec.DefDestGroup

                                                If Not dbAccess.SecureGroups_AddEdit(rsS_Group) Then _
                                                    bSuccess = False
                                            End If

                                            '** Remove all perms in any case so that only the SuperDest
                                            '** group will have perms to the newly added group.
                                            If (bSuccess AndAlso Not dbAccess.SecureGroupMaps_Clear(GroupID)) Then _
                                                bSuccess = False

                                            '** If there are other security limitations applied
                                            '** mapping existing groups, then synchronize all maps
                                            '** with the newly created group.
                                            If (bSuccess AndAlso Not dbAccess.Security_Synchronize_Mappings(GroupID)) Then _
                                                bSuccess = False

                                            '** Set the mode change flag
                                            '** If there is only one new group.  The SecureDest flag
                                            '** was set above, so there is no more we can do.
                                            If (AddedGroups.Count = 1) Then
                                                ' The secure stamp is set only once per save, on the
                                                ' first added group. Later new groups in the same
                                                ' pass rely on that single stamp.
                                                If (bSuccess AndAlso Not dbAccess.SecureBoxes_SetSecureStamp(DeviceEnums.DevConditionTypes.SecureDest)) Then _
                                                    bSuccess = False
                                            End If
                                        End If
                                    End If
                                End If
                            End If


                            If bSuccess Then

                                '** Determine if the device currently has access to
                                '** a group.
                                If LimitRecs.ContainsKey(GroupID) Then
                                    rsMem = LimitRecs.Item(GroupID)
                                Else
                                    rsMem = Nothing
                                End If
                                If (rsMem Is Nothing) Then
                                    bIsMember = False
                                Else
                                    bIsMember = rsMem.IsMember(m_ChannelNum)
                                End If

                                '** If the value of the checked state has changed
                                '** then add or modify the limit record.
                                If bIsMember <> bFlagState Then

                                    '** This may alter an existing limit or
                                    '** it may create a new limit.
                                    If (rsMem Is Nothing) Then
                                        ' A new member record is sized for every channel of the
                                        ' device, but only the current channel is set below.
                                        rsMem = New dbGroupMember(m_NumChannels)
                                        rsMem.MacNum = "00-00-00-00-00-00"
                                        rsMem.ItemMac = m_MacNum
                                        rsMem.GroupID = GroupID
                                    End If

                                    ' A clone is edited so that UpdateMembers receives both the
                                    ' old and the new record.
                                    rsMemNew = rsMem.Clone()
                                    If Not rsMemNew.SetMember(m_ChannelNum, bFlagState) Then
                                        bSuccess = False
                                    ElseIf Not dbAccess.GroupMemList_UpdateMembers(rsMem, rsMemNew) Then
                                        bSuccess = False
                                    Else
                                        bUpdate = True
                                    End If

                                End If

                            End If

                            '** Stop if error occurred
                            If Not bSuccess Then Exit For

                        Next hLV
                    End If
                End If
            End If

			'** Set the update flag for the box if
			'** the limit was modified, not yet set
			'** but the created group flag hasn't been set.
            If (bSuccess AndAlso bUpdate And AddedGroups.Count = 0) Then

                '** Update the box if necessary
                If bSuccess AndAlso Not dbAccess.Boxes_SetUpdateRequiredForDevCondition( _
                    DeviceEnums.DevConditionTypes.Polycom, ChangedMacs) Then

                    bSuccess = False

                End If

                ' This runs only when memberships changed and no group was created. When a group
                ' was created, Polycom has already flagged the devices, so
                ' the Polycom condition is not raised again. The device is added to ChangedMacs
                ' so the main list marks it after commit.
                If bSuccess Then
                    If Not dbAccess.Boxes_SetUpdateRequired(True, Me.m_MacNum) Then
                        bSuccess = False
                    ElseIf Not ChangedMacs Is Nothing Then
                        ChangedMacs.Add(m_MacNum)
                    End If
                End If

            End If

		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
			bSuccess = False
        End Try

        SaveGroups = bSuccess
	End Function

	Private Function SetAvailableGroups() As Boolean
		Dim bIgnoreClicks As Boolean
        Dim bFoundWarning As Boolean = False
        Dim bSuccess As Boolean
		Dim iLen As Integer
		Dim GroupNum As Integer
		Dim LastGroupNum As Integer
		Dim GroupID As String
		Dim GroupName As String
		Dim ListName As String
		Dim bShow As Boolean
		Dim bHasScope As Boolean
		Dim bIsValid As Boolean
		Dim oItem As System.Windows.Forms.ListViewItem
		Dim rsGroup As dbGroup = Nothing
		Dim rsRecs As Dictionary(Of String, dbGroup) = Nothing

        Try
            bSuccess = True
            bFoundWarning = False
            bIgnoreClicks = m_IgnoreClicks
            m_IgnoreClicks = True
            ' Sorting is turned off so items stay in the order added, which is list number 1 to
            ' 25.
            lv1.Sorting = SortOrder.None
            lv1.ListViewItemSorter = Nothing

            If Not m_ListTracker.ClearList() Then
                bSuccess = False

                '** Create the list of additional settings for this Device
            ElseIf (Me.m_HasMembers) Then
                If Not dbAccess.Groups_GetByBox(m_MacNum, rsRecs) Then
                    bSuccess = False
                End If

                ' This is the display width for the list number, which is 2 because 25 has two
                ' digits.
                iLen = CStr(25).Length

                For GroupNum = 1 To 25
                    GroupName = ""
                    bHasScope = False
                    bIsValid = False
                    ' List number N maps to group code N + 25. For example, list item 1 is code 26
                    ' and item 25 is code 50.
                    LastGroupNum = GroupNum + 25

                    ' A code with more digits than CURRENT_CODE_LENGTH is skipped entirely. With a
                    ' code length below 2, no item is listed.
                    If CStr(LastGroupNum).Length <= CURRENT_CODE_LENGTH Then
                        bShow = True
                        GroupID = LeadingZeros(CStr(LastGroupNum), CByte(CURRENT_CODE_LENGTH))

                        If Not rsRecs Is Nothing Then
                            If rsRecs.TryGetValue(GroupID, rsGroup) Then
                                bIsValid = True
                                GroupName = rsGroup.GroupName

                                ' If the device lacks scope support, a group with a scope is
                                ' hidden so it cannot be checked. The warning icon is still shown.
                                ' Otherwise a group carrying a scope, multicast address or port
                                ' stays listed but is shown in red.
                                If (Not m_HasScope) And rsGroup.ScopeID > 0 Then
                                    bHasScope = True
                                    bFoundWarning = True
                                    bShow = False
                                ElseIf (rsGroup.ScopeID > 0) Or (rsGroup.MulticastAddr.Length > 0) Or (rsGroup.MulticastPort > 0) Then
                                    bHasScope = True
                                    bFoundWarning = True
                                End If
                            End If
                        End If

                        If bShow Then

                            If GroupName.Length = 0 Then GroupName = String.Format(frmPolycom.BASE_NAME, GroupNum)
                            ListName = LeadingZeros(CStr(GroupNum), CByte(iLen)) & " - " & GroupName

                            oItem = New System.Windows.Forms.ListViewItem(ListName)
                            oItem.Name = GroupID
                            oItem.Tag = GroupNum
                            oItem.Checked = False
                            If (bHasScope) Then
                                oItem.ForeColor = System.Drawing.Color.Red
                            ElseIf (Not bIsValid) Then
                                oItem.ForeColor = SystemColors.GrayText
                            End If

                            If Not m_ListTracker.AddItem(oItem) Then bSuccess = False
                        End If
                    End If
                Next GroupNum
            End If

            SetAvailableGroups = bSuccess
        Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
            SetAvailableGroups = False
        Finally
            ' This is in Finally, so the warning icon reflects only the groups seen before any
            ' failure.
            Me.pbWarning.Visible = bFoundWarning
            m_IgnoreClicks = bIgnoreClicks
        End Try

    End Function

	Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
		Dim bSuccess As Boolean
		
		Try
			frmMaine.DefInstance.SetChangesPending(ChangedState)
			
			cmdApply.Enabled = ChangedState
			cmdCancel.Enabled = ChangedState
			
			m_InfoChanged = ChangedState
            ' Clearing the changed state also clears m_GroupsChanged. Setting it from a text edit
            ' leaves m_GroupsChanged alone, so address-only edits do not rewrite memberships.
            If (Not ChangedState) Then
                m_GroupsChanged = False
            End If

			bSuccess = True
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
			bSuccess = False
		End Try
		
		SetChangedState = bSuccess
	End Function

	Private Function SetNavButtonStates() As Boolean
		Dim iIndex As Integer
		Dim bSuccess As Boolean
		
		Try
			iIndex = cboChannel.SelectedIndex
			
			'** If index is < 0 or only one item, disable both buttons
			If (iIndex < 0) Or (cboChannel.Items.Count <= 1) Then
				cmdPrevious.Enabled = False
				cmdNext.Enabled = False
			Else
				If (iIndex > 0) Then
					cmdPrevious.Enabled = True
				Else
					cmdPrevious.Enabled = False
				End If
				If (iIndex < (cboChannel.Items.Count - 1)) Then
					cmdNext.Enabled = True
				Else
					cmdNext.Enabled = False
				End If
			End If
			
			bSuccess = True
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
			bSuccess = False
		End Try
		
		SetNavButtonStates = bSuccess
	End Function
	
	Private Sub SetupButtonImages()
		Try
			
			If (m_Scaler.UseLargeImages) Then
				cmdApply.Image = My.Resources.ApplyLarge
				cmdCancel.Image = My.Resources.CancelLarge
				cmdNext.Image = My.Resources.NavNextLarge
				cmdPrevious.Image = My.Resources.NavPreviousLarge
				pbWarning.Image = My.Resources.WarningLarge
			Else
				cmdApply.Image = My.Resources.ApplySmall
				cmdCancel.Image = My.Resources.CancelSmall
				cmdNext.Image = My.Resources.NavNextSmall
				cmdPrevious.Image = My.Resources.NavPreviousSmall
				pbWarning.Image = My.Resources.WarningSmall
			End If
			
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
		End Try
	End Sub


    Private Function SetupChannelList() As Boolean
        Dim mIgnoringClicks As Boolean
        Dim iIndex As Integer
        Dim iView As Integer
        Dim bSuccess As Boolean
        Dim PortName As String
        Dim iChan As Integer
        Dim bShouldAdd As Boolean
        Dim bHasSerial As Boolean
        Dim SelChannel As Integer
        Dim ChText As System.Text.StringBuilder
        Dim ChanList As List(Of Integer) = Nothing
        Dim ChanNames As Dictionary(Of Integer, String) = Nothing

        Try
            bSuccess = True

            '** Block updates
            mIgnoringClicks = m_IgnoreClicks
            m_IgnoreClicks = True
            cboChannel.Items.Clear()
            cboChannel.BeginUpdate()

            '** Load channels if available
            If ((m_NumChannels > 0) And (m_DevType >= 0)) Then

                '** Get the select channel number
                bHasSerial = DEVINFO(m_DevType).HasSerialCards
                ' The remembered channel is used only when it belongs to this device. Otherwise
                ' the first channel is selected.
                If (m_LastMacNum = m_MacNum) Then
                    SelChannel = m_LastChannel
                Else
                    SelChannel = 0
                End If

                '** Pre-load a list of channel names
                dbAccess.Channels_GetDescs(m_MacNum, ChanNames)

                '** Get a list of serial cards if required
                If bHasSerial Then
                    If Not dbAccess.SerialCards_GetConfig(m_MacNum, _
                      m_DevType, ChanList) Then bSuccess = False
                End If

                '** Add items if not an error
                If bSuccess Then

                    ChText = New System.Text.StringBuilder(100)

                    '** Loop to get individual out config items
                    For iView = 1 To m_NumChannels
                        bShouldAdd = False
                        iChan = iView - 1

                        '** If no serial cards, then display all channels
                        If Not bHasSerial Then
                            bShouldAdd = True
                        ElseIf (Not DEVINFO(m_DevType).CardInfo Is Nothing) Then
                            ' On devices with serial cards, only channels with group members are
                            ' listed. Combo indexes then differ from channel numbers, so
                            ' navigation moves by index and selection goes by ItemVal.
                            If (DEVINFO(m_DevType).CardInfo.HasGroupMems(iChan, ChanList)) Then _
                              bShouldAdd = True
                        End If

                        '** Show if required
                        If (bShouldAdd) Then

                            ChText.Clear()
                            ChText.Append(DEVINFO.GetPortIndexString(m_DevType, iChan, -1))

                            If ChanNames IsNot Nothing AndAlso ChanNames.ContainsKey(iChan) Then
                                PortName = ChanNames(iChan)
                                If (Len(PortName) > 0) Then
                                    ChText.Append(" - ")
                                    ChText.Append(PortName)
                                End If
                            End If

                            iIndex = cboChannel.Items.Add(New clsItemForList(iChan, ChText.ToString))

                            If (SelChannel = iChan) Then
                                cboChannel.SelectedIndex = iIndex
                            End If
                        End If
                    Next iView

                    '** Force selection of first item if none selected
                    If (cboChannel.SelectedIndex < 0) AndAlso (cboChannel.Items.Count > 0) Then
                        ' If the remembered channel is not listed, the first listed channel is
                        ' selected instead.
                        cboChannel.SelectedIndex = 0
                    End If

                End If

            End If

            SetupChannelList = bSuccess

        Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
            SetupChannelList = False
        Finally
            cboChannel.EndUpdate()

            ' This is in Finally, so m_ChannelNum is -1 whenever the combo ends up empty,
            ' including after a failure.
            m_ChannelNum = GetSelectedChannel()
            m_LastChannel = m_ChannelNum
            SynchLastChannel()

            SetupFormState()
            SetNavButtonStates()
            m_IgnoreClicks = mIgnoringClicks
        End Try

    End Function

	Private Function SetupControls() As Boolean
		
		Try
			'** Set max lengths
			txtAddr.MaxLength = 15
            txtPort.MaxLength = CStr(PORT_MAX).Length

            Dim sTip As String = "Some of the associated Audio Groups used for Polycom contain " & vbNewLine & _
                                 "additional settings, such as an Alternate Multicast Address or " & vbNewLine & _
                                 "defined Group Scope.  These settings may prevent Polycom paging " & vbNewLine & _
                                 "from working correctly.  The additional settings may need to be " & vbNewLine & _
                                 "removed from the related Audio Groups."

			'** Add ToolTip explaining why warning flag will show
            Me.ToolTip1.SetToolTip(pbWarning, sTip)

			SetupControls = True
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
			SetupControls = False
		End Try
	End Function

	Private Function SetupFormState() As Boolean
		Dim scroll As System.Drawing.Point
		
		Try
			If Me.AutoScroll Then
				scroll = Me.AutoScrollPosition
			Else
				scroll = New System.Drawing.Point(0, 0)
			End If
			
			If ((cboChannel.Items.Count > 0) And Me.m_HasMembers) Then
				gbGroups.Visible = True
				' Control positions are relative to the scrolled client area, so the scroll offset
				' is added back to the original top.
				PanelButtons.Top = m_OrigButtonTop + scroll.Y 
			Else
				gbGroups.Visible = False
				' When the groups box is hidden, the buttons move up into its place.
				PanelButtons.Top = gbGroups.Top
			End If
			
			SetupFormState = True
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
			SetupFormState = False
		End Try
	End Function
	
	Private Sub ToggleItemCheck(ByRef lvItem As System.Windows.Forms.ListViewItem, ByVal CheckedState As Boolean)
		Try
			' The item is set only when its state differs, because every assignment raises
			' ItemChecked and marks the form changed.
			If (lvItem.Checked <> CheckedState) Then
				lvItem.Checked = CheckedState
			End If
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
		End Try
	End Sub
	
	Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
		Dim bSuccess As Boolean
		Dim ErrMsg As String
		Dim iVal As Integer
		Dim sVal As String
		Dim ctl As System.Windows.Forms.Control = Nothing
		
		Try
			Me.Cursor = Cursors.WaitCursor
			
			'** Setup failed flag
			bSuccess = False
			MsgShown = False
			
			ErrMsg = ""

			Dim paramlist As New DataSupport.AddrCheckParams
			paramlist.CheckPolycom = False
			
			'** Verify multicast address
			If (ErrMsg = "") Then
				sVal = Trim(txtAddr.Text)
				
				If Not modUtility.ValidMulticast(sVal, True) Then
                    ErrMsg = "A valid Multicast Address is required."
                    ctl = txtAddr
                Else
                    ' Writing the normalized text back raises FieldChanged. That has no effect,
                    ' because this code runs only while the form is already in the changed state.
                    sVal = FixIP(sVal)
                    txtAddr.Text = sVal

                    '** Check if in use by other features
                    If dbAccess.Devices_MulticastAddrInUse(sVal, paramlist) Then
                        ErrMsg = "The Multicast Address that was entered is already in use by another feature.  Please enter a different address."
                        ctl = txtAddr
                    End If
                End If
			End If
			
			'** Verify multicast port
			If (ErrMsg = "") Then
				sVal = Trim(txtPort.Text)
                If Not modUtility.ValidPort(sVal, True) Then
                    ErrMsg = "The Multicast Port must be a valid number between " & 1 & " and " & PORT_MAX & "."
                    ctl = txtPort
                Else
                    iVal = CInt(sVal)
                    txtPort.Text = CStr(iVal)

                    '** Check if in use by other features
                    If dbAccess.Devices_PortInUse(CStr(iVal), paramlist) Then
                        ErrMsg = "The Multicast Port that was entered is already in use by another feature.  Please enter a different port."
                        ctl = txtPort
                    End If
                End If
			End If
			
			'** Check for configuration errors and display message if necessary
			If (ErrMsg = "") Then
				'** No errors
				bSuccess = True
			Else
				'** Display error
				MsgShown = True
				
				' The wait cursor is reset before the message box so it does not stay up during
				' the dialog.
				Me.Cursor = Cursors.Default
				MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")
				If ctl IsNot Nothing Then If ctl.Enabled Then ctl.Focus()
			End If

			VerifyData = bSuccess
		Catch excep As Exception
            System.Diagnostics.Trace.WriteLine(excep.ToString)
			VerifyData = bSuccess
		Finally
			Me.Cursor = Cursors.Default
		End Try
	End Function

    Private Function VerifyNewGroups(ByVal GroupRecs As Dictionary(Of String, dbGroup), ByRef MsgShown As Boolean) As Boolean
        Dim bSuccess As Boolean
        Dim GroupID As String
        Dim GroupName As String
        Dim bUpdate As Boolean
        Dim hLV As System.Windows.Forms.ListViewItem
        Dim DialogResult As System.Windows.Forms.DialogResult
        Dim rsTmp As dbCodeItem
        Dim rsConfs As List(Of dbCodeItem) = Nothing
        Dim frmWarn As frmPolycomWarn
        Dim BadGroupNames As List(Of String)

        Try
            bSuccess = True
            MsgShown = False
            bUpdate = False
            Me.Cursor = Cursors.WaitCursor

            '** Do not allow changes if group members are not active
            If (Me.CanSaveGroups()) Then

                If (GroupRecs Is Nothing) Then
                    bSuccess = False
                Else

                    BadGroupNames = New List(Of String)

                    For Each hLV In lv1.Items

                        '** Keep going if no error
                        If bSuccess Then
                            '** Extract information from item
                            GroupID = hLV.Name
                            ' The name passed to the warning is the list label, including its
                            ' number prefix.
                            GroupName = hLV.Text

                            '** If the new group has been checked
                            '** but cannot be found, warn of conflicts
                            '** if another group with the same number exists
                            If (hLV.Checked AndAlso Not GroupRecs.ContainsKey(GroupID)) Then
                                bUpdate = True

                                '** Clear the conflict record set for the
                                '** next conflict check.
                                rsConfs = Nothing

                                '** Setup the temp record for checking conflicts
                                rsTmp = New dbCodeItem
                                rsTmp.DialCode = GroupID
                                rsTmp.CodeType = DeviceEnums.CodeTypes.GroupCacheCode
                                rsTmp.CurrentCode = ""

                                '** Check for conflicts with this group ID
                                If Not dbAccess.DialCodes_GetItemConflicts(rsConfs, rsTmp, True) Then
                                    ' A failed lookup stops the loop, and the user is then asked
                                    ' whether to save without knowing the conflicts.
                                    bSuccess = False
                                    Exit For
                                ElseIf (Not rsConfs Is Nothing) AndAlso (rsConfs.Count > 0) Then
                                    BadGroupNames.Add(GroupName)
                                End If

                            End If
                            
                        End If
                    Next hLV

                    '** Bring up the warning message about upcoming conflicts
                    If bUpdate Then
                        If bSuccess Then
                            If (BadGroupNames.Count > 0) Then
                                frmWarn = New frmPolycomWarn()
                                frmWarn.BadGroupNames = BadGroupNames
                                DialogResult = frmWarn.ShowDialog()
                                frmWarn.Dispose()

                                '** On yes dialog result, save the new settings
                                If (DialogResult = Windows.Forms.DialogResult.Yes) Then
                                    bSuccess = True
                                Else
                                    bSuccess = False
                                    ' MsgShown tells the caller the user declined, so no second
                                    ' failure message is shown.
                                    MsgShown = True
                                End If
                            End If

                        ElseIf (MsgBox("The validity of new group codes could not be determined and conflicts might be created.  Do you want to save changes anyway?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Data Error") = MsgBoxResult.Yes) Then
                            bSuccess = True
                        Else
                            bSuccess = False
                            MsgShown = True
                        End If
                    End If

                End If
            End If

            VerifyNewGroups = bSuccess
        Catch excep As Exception
            bSuccess = False
            System.Diagnostics.Trace.WriteLine(excep.ToString)
            VerifyNewGroups = bSuccess
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

End Class
