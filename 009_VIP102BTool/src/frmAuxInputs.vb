Option Explicit On

Imports System.Windows.Forms
Imports System.Diagnostics
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' One tab per aux input on the device, and the selected tab's zero-based index is the aux input's
''' item index in the database.
''' </summary>
Friend Class frmAuxInputs
	Inherits System.Windows.Forms.Form

	'************************************************************************************************
	'*** Constants
	'************************************************************************************************
    Private Const NO_ITEM As Integer = -1

	'************************************************************************************************
	'*** Private Variables
	'************************************************************************************************
	Private m_MacNum As String = ""
    Private m_DevType As Integer = -1
	''' <summary>
	''' Equals TabControl1.SelectedIndex after SetCurrentItem, or NO_ITEM when there are no tabs.
	''' </summary>
	Private m_ItemIndex As Integer = NO_ITEM
	Private m_InfoChanged As Boolean = False
	''' <summary>
	''' While True, TextChanged does not mark the form dirty and tab events neither save nor reload,
	''' so code that fills controls does not trigger itself.
	''' </summary>
	Private m_IgnoreClicks As Boolean = False
    Private m_Scaler As New GuiScaler

	'************************************************************************************************
	'*** Shared Private Variables
	'************************************************************************************************
	Private Shared m_LastMacNum As String = ""
	''' <summary>
	''' Shared across instances so a form reopened for the same MacNum comes back on the tab last
	''' viewed.
	''' </summary>
	Private Shared m_LastIndex As Integer = 0

	'************************************************************************************************
	'*** Public Properties
	'************************************************************************************************
	Public Property MacNum() As String
		Get
			Return m_MacNum
		End Get
		Set(ByVal Value As String)
			m_MacNum = Value
		End Set
	End Property

	'************************************************************************************************
	'*** Overrides
	'************************************************************************************************
    Protected Overloads Overrides Sub ScaleControl(factor As SizeF, specified As BoundsSpecified)
		'Need to track our changes, this is what allows us to make adjustments
		'when the user drags the form to a screen with a different resolution.
        Try
            MyBase.ScaleControl(factor, specified)

            'Let our scaler track the changes.
            m_Scaler.AdjustCurrentFactor(factor)

            'Make adjustments
            SetupButtonImages()     '<- All controls with Windows XP themes

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

	'************************************************************************************************
	'*** Private Events
	'************************************************************************************************
	Private Sub frmAuxInputs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			' InitializeTabs sets SelectedIndex and LoadAuxData fills the text boxes; this keeps
			' those events from reloading or flagging changes.
			m_IgnoreClicks = True

			SetChangedState(False)
			HideAllControls()
			txtDesc.MaxLength = 30
			LoadData(True)

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		Finally
			m_IgnoreClicks = False
		End Try
	End Sub

	Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click
		Try
			ApplyChanges(True)

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
		Try
			' Reloads only the current tab from the database, dropping the edits; the device and
			' tabs are not re-read.
			LoadData(False)

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub SetInfoChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDesc.TextChanged, txtDialCode.TextChanged
		Try
			If Not m_IgnoreClicks Then
				SetChangedState(True)
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub txtDesc_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDesc.KeyPress
		Try
			Dim KeyAscii As Integer = AscW(e.KeyChar)
			' A rejected key comes back as 0 and is marked handled so it never reaches the box.
			Allow_ToolString_Only(KeyAscii)
			If KeyAscii = 0 Then
				e.Handled = True
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			' On an error the key is dropped rather than let through.
			e.Handled = True
		End Try
	End Sub

	Private Sub txtDialCode_KeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDialCode.KeyPress
		Try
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
	''' Deselecting fires while the old tab and m_ItemIndex are still current, so the save applies
	''' to the input being left. FromApplyButton is False here, so a code conflict always blocks the
	''' save.
	''' </summary>
	Private Sub TabControl1_Deselecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TabControl1.Deselecting
		Dim CancelRequested As Boolean

		Try
			If Not m_IgnoreClicks Then
				If Not SaveData(False, CancelRequested) Then
					' CancelRequested means a message or conflict form was already shown, so the
					' user stays on the tab without a second prompt.
					If CancelRequested Then
						'Allow them to cancel the deselect event
						e.Cancel = True
					Else
						' DefaultButton2 makes No the default, which keeps the user on the tab
						' with the unsaved edits.
						If MsgBox("The data for the current aux input could not be saved.  Do you want to continue?", MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Data Error") = MsgBoxResult.No Then
							e.Cancel = True
						End If
					End If
				End If
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
		Try
			If Not m_IgnoreClicks Then
				' Runs only after Deselecting allowed the change. LoadData clears the changed
				' state, so edits the user chose to abandon are discarded here.
				LoadData(False)
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	'************************************************************************************************
	'*** Private Functions
	'************************************************************************************************
	Private Function ApplyChanges(ByVal FromApplyButton As Boolean) As Boolean
		Dim RetVal As Boolean
		Dim CancelRequested As Boolean

		Try
			RetVal = SaveData(FromApplyButton, CancelRequested)

			' When CancelRequested is True the user has already seen why, so no second message is
			' shown.
			If Not RetVal And Not CancelRequested Then
				'The changes failed for some reason not related to a cancel request.
				MsgBox("The data for the current aux input could not be saved.", MsgBoxStyle.Exclamation, "Data Error")
			End If

			ApplyChanges = RetVal

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			ApplyChanges = RetVal
		End Try
	End Function

	Private Function HaveValidItem() As Boolean
		Dim RetVal As Boolean

		Try
			RetVal = False
			If m_ItemIndex > NO_ITEM Then RetVal = True

			HaveValidItem = RetVal

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			HaveValidItem = RetVal
		End Try
	End Function

	Private Function HideAllControls() As Boolean
		Try
			PanelCtrls.Visible = False
			PanelButtons.Visible = False

			Return True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try
	End Function

	Private Function InitializeTabs(ByVal NumItems As Integer) As Boolean
		Dim RetVal As Boolean
		Dim TabToSelect As Integer

		Try
			'Set the default return value
			RetVal = True

			'Set the default tab to select
			TabToSelect = 0

			'Create the number of tabs as needed
			If Not SetNumTabs(NumItems) Then
				RetVal = False
			Else
				'Get the input selection based on MacNum
				If (TabControl1.TabCount > 0) Then
					' The last tab is reused only for the same device and only if it still exists;
					' otherwise the first tab is selected.
					If (m_MacNum = m_LastMacNum) Then
						If (m_LastIndex >= 0 And m_LastIndex < TabControl1.TabCount) Then
							TabToSelect = m_LastIndex
						End If
					End If
				End If
			End If

			If (TabControl1.TabCount > 0) Then
				If (TabToSelect >= 0 And TabToSelect < TabControl1.TabCount) Then
					TabControl1.SelectedIndex = TabToSelect
				End If
			End If

			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try
	End Function

	Public Function LoadData(ByVal InitDevice As Boolean) As Boolean
		Dim RetVal As Boolean
		Dim IgnoreChanges As Boolean
		Dim BoxInfo As dbBox = Nothing

		Try
			'Assume success, this is an all or nothing function.
			RetVal = True

			' The previous value is put back in Finally, so a call made while clicks are already
			' ignored, as from Load, leaves them ignored.
			IgnoreChanges = m_IgnoreClicks
			m_IgnoreClicks = True

			'Set the cursor to the hourglass
			Me.Cursor = Cursors.WaitCursor

			If (InitDevice) Then
				'Setup the selected tab, initialize the device type and tabs.
				If Not dbAccess.Boxes_GetItem(BoxInfo, m_MacNum) Then
					'Couldn't get the aux inputs information for this device.
					RetVal = False

					' -1 marks the device type as unknown; the controls are hidden so nothing can
					' be edited.
					m_DevType = -1
					HideAllControls()
				Else
					m_DevType = BoxInfo.DevType

					' AuxInputs is the tab count; 0 leaves no tabs and SetMainControlStates hides
					' the panels.
					If Not InitializeTabs(BoxInfo.AuxInputs) Then RetVal = False

					'Initialize the control states
					If Not SetMainControlStates() Then RetVal = False
				End If
			End If

			'Get the selected tab
			If Not SetCurrentItem() Then RetVal = False

			'Load the aux input data based on the selected tab
			If Not LoadAuxData() Then RetVal = False

			LoadData = RetVal

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			LoadData = False
		Finally
			'Remember the device that was loaded
			m_LastMacNum = m_MacNum

			'Clear info changed state
			SetChangedState(False)

			'Clear the hourglass
			Me.Cursor = Cursors.Default

			m_IgnoreClicks = IgnoreChanges
		End Try
	End Function

	Private Function LoadAuxData() As Boolean
		Dim RetVal As Boolean
		Dim AuxInputInfo As dbCodeMisc = Nothing

		Try
			'Assume success, this is an all or nothing function.
			RetVal = True

			txtDesc.Text = ""
			txtDialCode.Text = ""
			' Overrides the designer MaxLength of 11 so typing matches the length VerifyData
			' requires.
			txtDialCode.MaxLength = CURRENT_CODE_LENGTH

			' With no tab selected the boxes stay blank and False is returned.
			If (Not HaveValidItem()) Then
				RetVal = False
			Else
				'Get the item associated with the current output
				If (Not dbAccess.CodeMisc_GetItem(m_MacNum, m_ItemIndex, CodeListItemTypes.AuxInput, AuxInputInfo)) Then
					RetVal = False
				Else
					'Load the data now
					txtDialCode.Text = AuxInputInfo.DialCode
					txtDesc.Text = AuxInputInfo.Description
				End If
			End If

			LoadAuxData = RetVal

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			LoadAuxData = False
		End Try
	End Function

	''' <summary>
	''' Callers without an Apply button can never let a conflicting dial code through.
	''' </summary>
	Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
		Try
			SaveData = SaveData(False, MsgShown)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try
	End Function

	''' <summary>
	''' Returns Success, not RetVal: True when nothing changed or the transaction committed.
	''' MsgShown is True when the user was already shown the reason for failure.
	''' </summary>
	Public Function SaveData(ByVal FromApplyButton As Boolean, ByRef MsgShown As Boolean) As Boolean
		Dim RetVal As Boolean
		Dim DevUpdateRequired As Boolean
		Dim ListSyncRequired As Boolean
		Dim CurrentDialCode As String
		Dim CurrentDescription As String
		Dim AlreadyInTrans As Boolean
		Dim SyncTitle As String = ""
		Dim Success As Boolean
		Dim ItemUpdated As Boolean
		Dim InputInfo As dbCodeMisc = Nothing
		Dim CurrentInfo As dbCodeMisc = Nothing
		Dim AffectedBoxes As List(Of String) = Nothing

		Try
			RetVal = True
			Success = False
			MsgShown = False

			'If the info on the screen has not changed then no need to actually save anything.
			If Not m_InfoChanged Then
				Success = True
			Else
				'Verify that we have a valid item
				If Not HaveValidItem() Then
					'Set the return value to false and get out
					RetVal = False
				Else
					'Set the cursor to the hourglass
					Me.Cursor = Cursors.WaitCursor

					'Get the current values from the database
					If dbAccess.CodeMisc_GetItem(m_MacNum, m_ItemIndex, CodeListItemTypes.AuxInput, CurrentInfo) Then
						CurrentDialCode = CurrentInfo.DialCode
						CurrentDescription = CurrentInfo.Description
					Else
						' A missing record counts as blank, so any entered code counts as a newly
						' added one for code-list synchronization.
						CurrentDialCode = ""
						CurrentDescription = ""
					End If

					'Verify that the data entered for the station is valid
					If Not VerifyData(FromApplyButton, CurrentDialCode, MsgShown) Then
						'Set the return value to false and get out
						RetVal = False
					Else
						'Create the new information
						InputInfo = New dbCodeMisc(m_MacNum, m_ItemIndex, CodeListItemTypes.AuxInput)
						' VerifyData has already written the trimmed code back to the box.
						InputInfo.DialCode = txtDialCode.Text
						InputInfo.Description = FixStringForTool(txtDesc.Text)

						If Not dbAccess.Transaction_Begin(SyncTitle) Then
							'Set the return value to false and get out
							RetVal = False
						Else
							'***
							'*** Update the changes in the database
							'***

							'Update the code item
							If RetVal Then
								If Not dbAccess.CodeMisc_AddEdit(InputInfo) Then
									'Set the return value to false and get out
									RetVal = False
								End If
							End If

							'Set the update required flag for this phone
							If RetVal Then
								' The box is flagged for update on every save, even when only the
								' description changed.
								If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
									'Set the return value to false and get out
									RetVal = False
								End If
							End If

							'*** Check the code list ***
							'Only update the code list if the device sends it's code list to the device
							If RetVal Then
								' Devices flagged ExcludeFromCodeList skip all code-list work;
								' only the record and the box update flag are written.
								If (Not DEVINFO(m_DevType).ExcludeFromCodeList) Then
									'Determine if we need to synchronize the code list because of the dial code change
									If ((Len(CurrentDialCode) = 0) Or (Len(InputInfo.DialCode) = 0)) And (CurrentDialCode <> InputInfo.DialCode) Then
										'Synchronize the code list
										If RetVal Then
											Dim ListItemTypes As New HashSet(Of CodeListItemTypes)
											ListItemTypes.Add(CodeListItemTypes.AuxInput)
											If Not dbAccess.CodeList_Synchronize(m_MacNum, ListItemTypes, AffectedBoxes, ListSyncRequired) Then
												'Set the return value to false and get out
												RetVal = False
											End If
										End If
									Else
										'Update the code list description if necessary
										If RetVal Then
											' Reset before each call so a True left from the
											' description step cannot mark the dial code step as
											' updated.
											ItemUpdated = False
											If Not dbAccess.CodeList_UpdateDesc(m_MacNum, m_ItemIndex, CodeListItemTypes.AuxInput, InputInfo.Description, CurrentDescription, ItemUpdated) Then
												'Set the return value to false and get out
												RetVal = False
											ElseIf ItemUpdated Then
												ListSyncRequired = True
											End If
										End If

										'Update the code list dial code if necessary
										If RetVal Then
											ItemUpdated = False
											If Not dbAccess.CodeList_UpdateDialCode(m_MacNum, m_ItemIndex, CodeListItemTypes.AuxInput, m_DevType, InputInfo.DialCode, CurrentDialCode, ItemUpdated) Then
												'Set the return value to false and get out
												RetVal = False
											ElseIf ItemUpdated Then
												ListSyncRequired = True
											End If
										End If

										'Update the device condition for the boxes affected by the code list changes
										If RetVal And ListSyncRequired Then
											If Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.CodeList, AffectedBoxes) Then
												'Set the return value to false and get out
												RetVal = False
											End If
										End If
									End If
								End If
							End If

							'******************************************************
							'*** Commit or rollback the transaction as required ***
							'******************************************************
							If Not RetVal Then
								' Any failed step undoes every write above, including the code
								' item itself.
								dbAccess.Transaction_Rollback()
							Else
								'Commit the changes
								Success = dbAccess.Transaction_Commit()
								If Success Then
									' The main form is told about pending device and list updates
									' only after the commit succeeds.
									frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
									If ListSyncRequired Then frmMaine.DefInstance.SetListUpdateRequired(True, AffectedBoxes)
									' The changed state is cleared only on a successful commit;
									' otherwise the edits and the enabled Apply button remain.
									SetChangedState(False)
								End If
							End If
						End If
					End If
				End If
			End If

			'Set the save data return value
			SaveData = Success

		Catch ex As Exception
			RetVal = False

			dbAccess.Transaction_Rollback(SyncTitle)

			Trace.WriteLine(ex.ToString)
			SaveData = Success
		Finally
			'Clear the hourglass
			Me.Cursor = Cursors.Default
		End Try
	End Function

	''' <summary>
	''' Apply and Cancel are enabled only while there are unsaved edits, and the main form is kept
	''' told of the same state.
	''' </summary>
	Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
		Try
			'Indicate to the main form that there are or are not changes pending
			frmMaine.DefInstance.SetChangesPending(ChangedState)

			'Enable/Disable the buttons as needed
			cmdApply.Enabled = ChangedState
			cmdCancel.Enabled = ChangedState

			'Set the changed state
			m_InfoChanged = ChangedState

			Return True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		End Try
	End Function

	Private Function SetCurrentItem() As Boolean
		Try
			'Set the default return value
			m_ItemIndex = NO_ITEM

			If (TabControl1.TabCount > 0) Then
				If TabControl1.SelectedTab IsNot Nothing Then
					' The tab index is used directly as the item index; m_LastIndex is stored in
					' Finally, so it becomes NO_ITEM when there are no tabs.
					m_ItemIndex = TabControl1.SelectedIndex
				End If
			End If

			Return True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return False
		Finally
			'Store the current index
			m_LastIndex = m_ItemIndex
		End Try
	End Function

	Private Function SetMainControlStates() As Boolean
		Try
			Dim ControlState As Boolean

			'Determine if we are viewing any values.
			ControlState = (TabControl1.TabCount > 0)

			'Set the visible state of the panels as required
			PanelCtrls.Visible = ControlState
			PanelButtons.Visible = ControlState

			SetMainControlStates = True

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			SetMainControlStates = False
		End Try
	End Function

	Private Function SetNumTabs(ByVal NeedCount As Integer) As Boolean
		Try
			Dim TabPg As TabPage
			Dim CurrCount As Integer
			Dim Counter As Integer

			' A negative count is treated as zero.
			If NeedCount < 0 Then NeedCount = 0

			'Get the number of tab pages we need
			CurrCount = TabControl1.TabCount

			If NeedCount > CurrCount Then
				'We need to add tab pages
				For Counter = CurrCount + 1 To NeedCount
					TabControl1.TabPages.Add(CStr(Counter))
				Next Counter
			ElseIf NeedCount < CurrCount Then
				'Remove the tab pages
				For Counter = CurrCount To NeedCount + 1 Step -1
					TabPg = TabControl1.TabPages(Counter - 1)
					TabControl1.TabPages.Remove(TabPg)
					TabPg.Dispose()
					TabPg = Nothing
				Next Counter
			End If

			'Adjust the text in the tab pages as required
			If TabControl1.TabCount <> CurrCount Then
				'The number changed or could have changed, make sure the text is correct
				For Counter = 1 To TabControl1.TabCount
					' Tab captions are one-based: the tab at index 0 reads "1".
					If StrComp(TabControl1.TabPages(Counter - 1).Text, CStr(Counter), CompareMethod.Binary) <> 0 Then TabControl1.TabPages(Counter - 1).Text = CStr(Counter)
				Next Counter
			End If

			'Determine if we have the correct number of tabs
			If TabControl1.TabCount = NeedCount Then
				SetNumTabs = True
			Else
				SetNumTabs = False
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			SetNumTabs = False
		Finally
			' In Finally so tab widths are recomputed whatever the outcome.
			SetTabPageSize()
		End Try
	End Function

	Private Function SetTabPageSize() As Boolean
		Dim NumTabs As Integer
		Dim TabWidth As Integer

		Try
			Dim TabHeight As Integer

			Dim MinimumTabWidth As Integer = m_Scaler.ScaleWidthByCurrent(24)
			Dim DefaultTabWidth As Integer = m_Scaler.ScaleWidthByCurrent(45)

			'Get the height of the tab sizes
			TabHeight = m_Scaler.ScaleHeightByCurrent(18)

			TabWidth = DefaultTabWidth

			'Get the number of tabs and calculate our tab width
			NumTabs = TabControl1.TabCount
			If NumTabs > 0 Then
				'*** Adjusted to add scaling variables
				TabWidth = (TabControl1.Width \ NumTabs) - m_Scaler.ScaleWidthByCurrent(1)

				'If the tabs are small, set them the width we want.
				If TabWidth < MinimumTabWidth Then
					TabWidth = MinimumTabWidth
				ElseIf TabWidth > DefaultTabWidth Then
					TabWidth = DefaultTabWidth
				End If
			End If

			TabControl1.ItemSize = New System.Drawing.Size(TabWidth, TabHeight)

			SetTabPageSize = True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			SetTabPageSize = False
		End Try
	End Function

	Private Sub SetupButtonImages()
		Try
			' Called again after every rescale so the images follow the current scale.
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

	Private Function VerifyData(ByVal FromApplyButton As Boolean, ByVal CurrDialCode As String, ByRef MsgShown As Boolean) As Boolean
		Dim RetVal As Boolean
		Dim ErrMsg As String
		Dim EnteredDialCode As String
		Dim CtrlToFocus As Control = Nothing
		Dim EnteredItem As dbCodeItem
		Dim ErrorForm As frmCodeErrors
		Dim InvalidCodes As List(Of dbCodeItem) = Nothing

		Try
			'Set the cursor to the hourglass
			Me.Cursor = Cursors.WaitCursor

			'Make sure the return value is false to provide
			'error checking.  We want to make sure something sets
			'this value to true explicitly.
			RetVal = False

			'Indicate that an error message has not been shown to the user
			MsgShown = False
			ErrMsg = ""

			' The trimmed code is written back to the box, and SaveData reads the box afterwards,
			' so the stored code carries no surrounding spaces.
			EnteredDialCode = Trim(txtDialCode.Text)

			'Verify the DialCode
			If (ErrMsg = "") And Not MsgShown Then
				Dim ValidDialCode As Boolean

				'Strip the formatting off of the digits
				txtDialCode.Text = EnteredDialCode

				'For VIP-22x devices the dial codes are currently digits only.
				'For CX devices the dial codes are strings (also could be considered
				'                                           digits by the code, however
				' they need to be treated differently for validation.

				ValidDialCode = False
				' A code is either blank or exactly CURRENT_CODE_LENGTH digits; shorter codes are
				' rejected.
				If (EnteredDialCode.Length = 0) Then
					'Ok to leave blank
					ValidDialCode = True
				ElseIf (EnteredDialCode.Length = CURRENT_CODE_LENGTH) AndAlso AllDigits(EnteredDialCode) Then
					'Ok to enter if a digit
					ValidDialCode = True
				End If

				If Not ValidDialCode Then
					'The Dial Code must be {CurrentLength} digits
					ErrMsg = "The Dial Code must be " & CURRENT_CODE_LENGTH & " digits or left blank."
					CtrlToFocus = txtDialCode
				End If
			End If

			'*** Verify that the entered dial code is unique ***
			If (ErrMsg = "") And Not MsgShown Then
				' Blank codes skip the conflict check.
				If (EnteredDialCode.Length > 0) Then
					'Need to validate that the entered Dial Code is unique for the connect key
					'This will not verify the action, just the uniqueness of the entered data
					'The code list actions are processed during the save data process
					EnteredItem = New dbCodeItem
					EnteredItem.DialCode = EnteredDialCode
					EnteredItem.CodeType = CodeTypes.AuxInputCode
					EnteredItem.CurrentCode = CurrDialCode
					EnteredItem.MacNum = m_MacNum
					EnteredItem.DevType = m_DevType
					EnteredItem.ItemIndex = m_ItemIndex

					' If conflicts cannot be looked up, the code is treated as invalid rather than
					' accepted.
					If Not dbAccess.DialCodes_GetItemConflicts(InvalidCodes, EnteredItem) Then
						ErrMsg = "The validity of the entered Dial Code could not be determined."
						CtrlToFocus = txtDialCode
					ElseIf InvalidCodes.Count > 0 Then
						'The DialCodeList was not updated, get the reason we can't
						'make this change on this output.
						ErrorForm = New frmCodeErrors
						ErrorForm.ErrorType = frmCodeErrors.CodeErrorTypes.ConflictEntered
						ErrorForm.EnteredItem = EnteredItem
						ErrorForm.InvalidCodes = InvalidCodes
						ErrorForm.AvoidFullRefresh = True
						ErrorForm.ShowDialog()

						'If we can't continue, set the MsgShown flag.
						If Not FromApplyButton Or Not ErrorForm.AllowContinue Then
							MsgShown = True
							CtrlToFocus = txtDialCode
						End If

						'Free the resources used by the form
						ErrorForm.Dispose()
						ErrorForm = Nothing
					End If
				End If
			End If

			If (ErrMsg = "") And Not MsgShown Then
				RetVal = True
			Else
				' The message box is shown only when no conflict form was shown.
				If Not MsgShown Then
					MsgShown = True

					'Restore the cursor to default before showing the error message to the user.
					Me.Cursor = Cursors.Default

					MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")
				End If

				'Don't set focus to an invisible (disabled) control.
				If CtrlToFocus IsNot Nothing Then
					If CtrlToFocus.Enabled Then
						CtrlToFocus.Focus()
					End If
				End If
			End If

			'Set the return value
			VerifyData = RetVal

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			VerifyData = RetVal
		Finally
			'Restore the cursor
			Me.Cursor = Cursors.Default
		End Try
	End Function

End Class
