' Lists the system-wide device features that the database currently has devices for, and lets the
' user switch every checked feature on or off across all applicable devices. Load asks dbAccess
' about each feature and adds a clsItemForList entry tagged with a FeaturesVals value. The Enable
' and Disable buttons both call SetSystemFeatures with the desired state. That routine confirms
' with the user, wraps the whole batch in a multi transaction and gives each checked feature its
' own inner transaction. AnyChanged is cleared on load and becomes True only when some feature
' reports an applied change and the multi transaction ends successfully, so a caller can read it
' after the form closes.
Imports VoipDataAccess
Imports VoipShell.DeviceShell
Imports VoipDeviceInfo.DeviceEnums

Friend Class frmSetFeatures

	'Features values
	'-----------------------------------------------------------------------------
	Private Enum FeaturesVals
		''' <summary>
		''' The values run from 1 to 13 and are stored as ItemVal on list items, then mapped back in
		''' the Select Case of SetSystemFeatures. The order of the list comes from Load, not from
		''' these values; for example SNMP (12) is added before the entries valued 9 and 10.
		''' </summary>
		PrivacyTone = 1
		ChannelPreAnnounce
		SIPPreAnnounce
		ChannelRingbackTone
		ChannelIncompleteMsg
		ChannelAuxInput
		GMCastActive
		SIPActive
		Polycom
		Cistera		   'VIP-SW
		FlashGroups							 'VIP-2004
		SNMP
		WebInterface
	End Enum

	'Form data property variables
	'-----------------------------------------------------------------------------
	Private _AnyChanged As Boolean
	''' <summary>
	''' Public so the opener can check it after the form closes; only Load (False) and the Finally
	''' block of SetSystemFeatures (True) write it here.
	''' </summary>
	Public Property AnyChanged() As Boolean
		Get
			Return _AnyChanged
		End Get
		Set(ByVal Value As Boolean)
			_AnyChanged = Value
		End Set
	End Property

	'Form event handlers
	'-----------------------------------------------------------------------------
	Private Sub frmSetFeatures_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'Set up the form
		'-------------------------------------------------------------------------
		Try

			' Reset first so the property reflects only what happens during this showing of the
			' form.
			AnyChanged = False

			'Set the icon
			Me.Icon = My.Resources.BoxGray

			'Load the features that can be set into the list box
			'-------------------------------------------------------------------------
			clbFeatures.Items.Clear()

			' Scratch flag for the two features that are offered under either of two conditions;
			' it is set back to False before each reuse.
			Dim Exists As Boolean

			' A feature is added only when its check reports matching devices, so
			' SetSystemFeatures never sees a feature that has no target here.
			If dbAccess.Boxes_ExistForDevCondition(DevConditionTypes.PrivacyTone) Then
				clbFeatures.Items.Add(New clsItemForList(FeaturesVals.PrivacyTone, "Privacy Tone"))
			End If

			If dbAccess.Boxes_ExistForDevCondition(DevConditionTypes.ChannelPreAnnounce) Then
				clbFeatures.Items.Add(New clsItemForList(FeaturesVals.ChannelPreAnnounce, "Channel Pre-Announce Tone (Call)"))
			End If

			Exists = False
			' SIP pre-announce is offered if either condition holds; ElseIf skips the second query
			' once the first one succeeds.
			If dbAccess.Boxes_ExistForDevCondition(DevConditionTypes.SIPPreAnnBasic) Then
				'VIP-SW
				Exists = True
			ElseIf dbAccess.Boxes_ExistForDevCondition(DevConditionTypes.SIPSettings) Then
				Exists = True
			End If
			If Exists Then
				clbFeatures.Items.Add(New clsItemForList(FeaturesVals.SIPPreAnnounce, "SIP Pre-Announce Tone (Page)"))
			End If

			If dbAccess.Boxes_ExistForDevCondition(DevConditionTypes.ChannelRingbackTone) Then
				clbFeatures.Items.Add(New clsItemForList(FeaturesVals.ChannelRingbackTone, "Ringback Alert Tone"))
			End If

			If dbAccess.Boxes_ExistForDevCondition(DevConditionTypes.ChannelIncompleteMsg) Then
				clbFeatures.Items.Add(New clsItemForList(FeaturesVals.ChannelIncompleteMsg, "Incomplete Call Message"))
			End If

			If dbAccess.Boxes_ExistForDevCondition(DevConditionTypes.ChannelAuxInput) Then
				clbFeatures.Items.Add(New clsItemForList(FeaturesVals.ChannelAuxInput, "Channel Aux Input Enabled"))
			End If

			If dbAccess.Boxes_ExistForDevCondition(DevConditionTypes.GMCastActive) Then
				clbFeatures.Items.Add(New clsItemForList(FeaturesVals.GMCastActive, "Generic Multicast"))
			End If

			If dbAccess.Boxes_ExistForDevCondition(DevConditionTypes.SIPActive) Then
				clbFeatures.Items.Add(New clsItemForList(FeaturesVals.SIPActive, "SIP Communications"))
			End If

			Exists = False
			'VIP-2004
			If dbAccess.FlashGroups_AnyRecords Then
				Exists = True
			ElseIf dbAccess.Flashers_AnyUseGroups(False) Then
				Exists = True
			End If
			If Exists Then
				clbFeatures.Items.Add(New clsItemForList(FeaturesVals.FlashGroups, "Flasher Groups"))
			End If

			If dbAccess.Boxes_ExistForDevCondition(DevConditionTypes.SNMP) Then
				clbFeatures.Items.Add(New clsItemForList(FeaturesVals.SNMP, "SNMP"))
			End If

			If dbAccess.Boxes_ExistForDevCondition(DevConditionTypes.Polycom) Then
				clbFeatures.Items.Add(New clsItemForList(FeaturesVals.Polycom, "Polycom"))
			End If

			If dbAccess.Boxes_ExistForDevCondition(DevConditionTypes.Cistera) Then
				clbFeatures.Items.Add(New clsItemForList(FeaturesVals.Cistera, "Cistera"))   'VIP-SW
			End If

			' Web Interface has its own existence check rather than a device condition.
			If dbAccess.WebInterface_Exists Then					  'VIP-SW
				clbFeatures.Items.Add(New clsItemForList(FeaturesVals.WebInterface, "Web Interface"))
			End If

			'Setup the form based on the number of features listed
			'-----------------------------------------------------------------------
			If clbFeatures.Items.Count > 0 Then
				'We have items in the list
				cmdEnable.Enabled = True
				cmdDisable.Enabled = True
				gb1.Text = "Select the features to be set in all applicable devices"
			Else
				'No items in the list
				cmdEnable.Enabled = False
				cmdDisable.Enabled = False
				' With an empty list both action buttons are disabled, so SetSystemFeatures is
				' only reachable when at least one item exists; Close stays usable.
				gb1.Text = "No features are available that can be set at this time"
			End If

		Catch ex As System.Exception
			' A failure part way through is only traced; items added before it stay listed and the
			' buttons keep whatever state they had.
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
		Try
			Me.Close()
		Catch ex As System.Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdEnable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEnable.Click
		' Filled ByRef by SetSystemFeatures; it tells this handler whether the user has already
		' seen a message. For example, answering No to the confirmation sets it True, so no second
		' box appears and the form stays open.
		Dim MsgShown As Boolean
		Try
			' The form closes only on full success; on failure it stays open so the selection can
			' be changed and retried.
			If SetSystemFeatures(True, MsgShown) Then
				Me.Close()
			ElseIf Not MsgShown Then
				MsgBox("The selected features could not be enabled in all applicable devices.", MsgBoxStyle.Exclamation, "Data Error")
			End If
		Catch ex As System.Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Mirrors cmdEnable_Click with NewState False and its own wording.
	''' </summary>
	Private Sub cmdDisable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDisable.Click
		Dim MsgShown As Boolean
		Try
			If SetSystemFeatures(False, MsgShown) Then
				Me.Close()
			ElseIf Not MsgShown Then
				MsgBox("The selected features could not be disabled in all applicable devices.", MsgBoxStyle.Exclamation, "Data Error")
			End If
		Catch ex As System.Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	'Data modification code
	'-----------------------------------------------------------------------------
	Private Function SetSystemFeatures(ByVal NewState As Boolean, ByRef MsgShown As Boolean) As Boolean
		' Returns True only when items are checked, the user confirms, and the multi transaction
		' and every checked feature's inner transaction all begin and complete. A failure on one
		' feature sets Result False, but the loop still goes on to the remaining checked features.
		Dim WasChecked As Boolean
		Dim Ndx As Integer
		Dim Result As Boolean
		Dim ActionText As String
		Dim FeatureVal As Integer
		Dim TranMsg As String
		Dim FeatureSet As Boolean
		Dim ChangeApplied As Boolean
		' Accumulates across features, while ChangeApplied is reset for each one; it decides
		' whether AnyChanged is raised at the end.
		Dim AnyChangesApplied As Boolean

		'Initialize
		'-------------------------------------------------------------------------
		TranMsg = ""
		Try
			'Initialize
			'-------------------------------------------------------------------------
			Result = True
			' Cleared so that only the paths that show their own box report True.
			MsgShown = False

			' ActionText feeds the confirmation title and text, and is lowercased for the
			' selection message; for example "Enable" becomes "enable".
			If NewState Then
				ActionText = "Enable"
			Else
				ActionText = "Disable"
			End If

			'Verify that features were selected that can be set
			'-------------------------------------------------------------------------
			If Not clbFeatures.CheckedItems Is Nothing AndAlso clbFeatures.CheckedItems.Count > 0 Then
				WasChecked = True
			End If

			' WasChecked starts False, so an empty checked set stops here before any prompt or
			' transaction.
			If Not WasChecked Then
				'None of the features listed were selected
				Result = False
				MsgShown = True
				MsgBox("The features that you want to " & LCase(ActionText) & " must be selected.", MsgBoxStyle.Exclamation, "Features Required")

			Else
				'Verify that the user is sure
				'-------------------------------------------------------------------------
				If MsgBox(ActionText & " the selected features in all applicable devices?", _
						  MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, _
						  ActionText & " Features") <> MsgBoxResult.Yes Then
					'User does not want to enable/disable the features listed
					Result = False
					' Declining counts as a failure but sets MsgShown, so the click handler
					' neither closes the form nor shows its error box.
					MsgShown = True

				Else

					' The wait cursor is restored by the outer Finally on every path, including
					' exceptions.
					Me.Cursor = Cursors.WaitCursor

                    ' If this fails, Result is False with MsgShown still False, so the click
                    ' handler shows its generic message and no feature is touched.
                    If Not dbAccess.Transaction_MultiBegin() Then
                        'Error starting the transaction
                        Result = False
                    Else
                        Try
                            'Set the appropriate values
                            '-----------------------------------------------------------------
                            For Ndx = 0 To clbFeatures.Items.Count - 1
                                If clbFeatures.GetItemChecked(Ndx) Then
                                    Try
                                        ' Per-feature state is reset so values from an earlier
                                        ' feature cannot carry into this one.
                                        TranMsg = ""
                                        FeatureSet = False
                                        ChangeApplied = False

                                        'Determine the action that needs taken
                                        'NOTE: Since pertinent information between a property definition and the
                                        '		associated field is stored in the database, we do not need to call
                                        '		the Properties_SetWithValue function.
                                        '-----------------------------------------------------------------
                                        FeatureVal = CType(clbFeatures.Items(Ndx), clsItemForList).ItemVal

                                        ' Each feature gets its own transaction inside the multi
                                        ' one. Rollback in this routine targets only the current
                                        ' feature, and features committed on earlier passes are
                                        ' not rolled back here.
                                        If Not dbAccess.Transaction_Begin(TranMsg) Then
                                            'Error setting up the transaction
                                            Result = False

                                        Else
                                            ' The five channel features share Channels_SetTone
                                            ' with their device condition, generic multicast and
                                            ' SIP share Properties_SetFeature, and the rest have
                                            ' dedicated setters. Each setter returns success and
                                            ' reports through ChangeApplied whether anything
                                            ' changed. All 13 enum values have a case.
                                            Select Case FeatureVal
                                                Case FeaturesVals.PrivacyTone
                                                    FeatureSet = dbAccess.Channels_SetTone(DevConditionTypes.PrivacyTone, NewState, ChangeApplied)
                                                Case FeaturesVals.ChannelPreAnnounce
                                                    FeatureSet = dbAccess.Channels_SetTone(DevConditionTypes.ChannelPreAnnounce, NewState, ChangeApplied)
                                                Case FeaturesVals.SIPPreAnnounce
                                                    FeatureSet = dbAccess.SIPExtensions_SetPreAnnounce(NewState, ChangeApplied)
                                                Case FeaturesVals.ChannelRingbackTone
                                                    FeatureSet = dbAccess.Channels_SetTone(DevConditionTypes.ChannelRingbackTone, NewState, ChangeApplied)
                                                Case FeaturesVals.ChannelIncompleteMsg
                                                    FeatureSet = dbAccess.Channels_SetTone(DevConditionTypes.ChannelIncompleteMsg, NewState, ChangeApplied)
                                                Case FeaturesVals.ChannelAuxInput
                                                    FeatureSet = dbAccess.Channels_SetTone(DevConditionTypes.ChannelAuxInput, NewState, ChangeApplied)
                                                Case FeaturesVals.GMCastActive
                                                    FeatureSet = dbAccess.Properties_SetFeature(DevConditionTypes.GMCastActive, NewState, ChangeApplied)
                                                Case FeaturesVals.SIPActive
                                                    FeatureSet = dbAccess.Properties_SetFeature(DevConditionTypes.SIPActive, NewState, ChangeApplied)
                                                Case FeaturesVals.SNMP
                                                    FeatureSet = dbAccess.SNMP_SetEnabled(NewState, ChangeApplied)
                                                Case FeaturesVals.Polycom
                                                    FeatureSet = dbAccess.Polycom_SetEnabled(NewState, ChangeApplied)
                                                Case FeaturesVals.Cistera												 'VIP-SW
                                                    FeatureSet = dbAccess.Cistera_SetEnabled(NewState, ChangeApplied)
                                                Case FeaturesVals.FlashGroups												   'VIP-2004
                                                    FeatureSet = dbAccess.Flashers_ToggleUseGroups(NewState, ChangeApplied)
                                                Case FeaturesVals.WebInterface												   'VIP-SW
                                                    FeatureSet = dbAccess.WebInterface_SetAllEnabled(NewState, ChangeApplied)
                                            End Select

                                            ' MsgShown stays False on this path, so the click
                                            ' handler also shows its own generic message.
                                            If Not FeatureSet Then
                                                'A data error has occurred.  An appropriate message has been shown.
                                                Result = False
                                                dbAccess.Transaction_Rollback()

                                            ElseIf Not dbAccess.Transaction_Commit Then
                                                'Error committing the change
                                                Result = False
                                                FeatureSet = False
                                            Else
                                                ' A successful commit whose setter reported no
                                                ' change leaves AnyChangesApplied untouched.
                                                If ChangeApplied Then
                                                    AnyChangesApplied = True
                                                End If
                                            End If

                                        End If			'dbAccess.Transaction_Begin(TranMsg)

                                    Catch ex As Exception
                                        ' An exception from a setter or commit is confined to this
                                        ' feature: it is rolled back with TranMsg, and the loop
                                        ' moves on to the next checked item.
                                        Result = False
                                        dbAccess.Transaction_Rollback(TranMsg)
                                        Trace.WriteLine(ex.ToString)
                                    End Try
                                End If
                            Next

                        Catch ex As Exception
                            Result = False
                            Trace.WriteLine(ex.ToString)
                        Finally
                            ' Running in Finally, the multi transaction is ended even when the
                            ' loop throws. AnyChanged is raised only if this end succeeds, so a
                            ' failed end leaves AnyChanged unchanged even after features were
                            ' committed.
                            If Not dbAccess.Transaction_MultiEnd Then
                                'Error returning the database to multiuser mode
                                Result = False
                            ElseIf AnyChangesApplied Then
                                AnyChanged = True
                            End If
                        End Try
                    End If
				End If

			End If

			Return Result

		Catch ex As System.Exception
			Trace.WriteLine(ex.ToString)
			' Exceptions outside the inner handlers return False without setting MsgShown, so the
			' click handler shows its generic message.
			Return False
		Finally
			' Restores the cursor set before the transactions, including on early returns for the
			' empty selection or a declined confirmation.
			Me.Cursor = Cursors.Default
		End Try
	End Function

End Class
