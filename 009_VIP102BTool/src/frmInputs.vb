' Edits the input settings of one device, chosen by MacNum, one card and port at a time. Control
' handlers guard on m_IgnoreClicks so that changes the code makes itself are not counted as user
' edits. User edits go through SetChangedState(True) and are written later by ApplyChanges, which
' runs before the copy, link and supervision actions open. Switching card or tab first asks
' HandleItemSwitched and can be refused. A change of input configuration is different: it is
' written at once inside a database transaction and then reloaded with LoadData.
Imports Nortavio.Common
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Partial Friend Class frmInputs
	Inherits System.Windows.Forms.Form

#Region " WinForm Designer Support "

    ''' <summary>
    ''' Runs the base scaling first so the form has its new size. It then passes the same factor to
    ''' m_Scaler, so the scaler's current factor stays in step, and rebuilds the button images at
    ''' the new size. A failure is only traced, so a scaling error leaves the form open.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try

            'Perform normal scaling
            MyBase.ScaleControl(factor, specified)

            'Notify the scaler of the change
            m_Scaler.AdjustCurrentFactor(factor)

            'Update the button images
            SetupButtonImages()

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' m_IgnoreClicks is set before any control is touched, so SelectedIndexChanged and
    ''' CheckedChanged events raised during setup do not mark the form changed or start a reload.
    ''' LoadData sits in Finally, so data still loads if setup throws, and clicks are allowed again
    ''' only after that load.
    ''' </summary>
    Private Sub frmInputs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'Begin ignoring click events
            m_IgnoreClicks = True

            'Initialize private variables
            m_DevType = 0
            m_NumInputs = 0
            m_NumChannels = 0
            m_Use848Values = False
            m_Ext848Values = False
            m_HasSIPSettings = False
            m_CountdownItem = Nothing
            m_CountdownIndex = -1
            m_ConfigStyle = Nothing
            m_UserDefined = False
            m_HasSerialCards = False
            m_HasScope = False
            m_HasBootDelay = False
            m_HasIgnoreBoot = False
            m_HasValidityDelay = False
            m_HasVPH = False
            m_HasSIPActiveTime = False
            m_HasSIPFwdRequest = False
            m_HasDetachInputs = False
            m_HasAutoDestLookup = False
            m_SuperStyle = SuperviseStyles.None
            m_SuperSettings = False
            m_FeatSet = Nothing
            ' The version object starts from the library default rather than Nothing.
            m_VersObj = VoipDeviceInfo.VersFuncs.DefaultVersion()
            ' m_InputConfig is the value that cboInputConfig_SelectedIndexChanged compares the new
            ' selection against. 255 is also the value that handler treats as forcing Supervised
            ' off on the input base.
            m_InputConfig = 255
            m_InputType = 0
            ' -1 in both indexes means no placeholder entry is tracked in cboControl or
            ' cboChannel. cboChannel_SelectedIndexChanged checks for >= 0 before comparing.
            m_MissingCtrlIndex = -1
            m_MissingChnlIndex = -1

            'Initialize the panel tops
            m_InitCmdTop = PanelButtons.Top
            ' These starting panel tops, together with m_InitCmdTop just above, are saved before
            ' any layout change so that later repositioning has a fixed starting point.
            m_InitMainTop = PanelMain.Top
            m_InitCardTop = PanelCard.Top
            m_InitConfigTop = PanelConfig.Top

            'Initialize the combobox width
            m_InitConfigWidth = cboInputConfig.Width

            'Save the normal control width
            m_NormCtrlWidth = cboValAuto.Width

            'Save the shortened control width
            m_ShortCtrlWidth = cboFunction.Width

            'Initialize the scan informational state
            SetVOXInfoState(False, -1)

            'Reset the changed state
            SetChangedState(False)

            'Hide all controls
            HideAllControls()

            'Load base controls
            InitBaseControls()

        Catch tExp As Exception
            ' Setup errors are only traced. The Finally block still loads data and turns clicks
            ' back on.
            Trace.WriteLine(tExp.ToString())
        Finally
            'Load data
            LoadData(True, True)

            'Stop ignoring click events
            m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' m_MacNum is passed to every dbAccess call, to the DeviceInfo sample-device check and to each
    ''' child dialog this form opens.
    ''' </summary>
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain stores with no range check. InitCardNum and InitPortNum hold the card and port the
    ''' caller asks for.
    ''' </summary>
    Public Property InitCardNum() As Integer
        Get
            Return m_InitCardNum
        End Get
        Set(ByVal Value As Integer)
            m_InitCardNum = Value
        End Set
    End Property

    Public Property InitPortNum() As Integer
        Get
            Return m_InitPortNum
        End Get
        Set(ByVal Value As Integer)
            m_InitPortNum = Value
        End Set
    End Property

    ''' <summary>
    ''' m_LastCardNum is what cboCardNum_SelectedIndexChanged compares the new card against, and
    ''' what it restores when a switch is refused.
    ''' </summary>
    Public ReadOnly Property LastCardNum() As Integer
        Get
            Return m_LastCardNum
        End Get
    End Property

    Public ReadOnly Property LastPortNum() As Integer
        Get
            Return m_LastPortNum
        End Get
    End Property

    ''' <summary>
    ''' Opens frmAddCodeMap to add a control code map. The dialog is seeded with a clone of the
    ''' selected map when that map allows editing. Hybrid and virtual maps are offered only when
    ''' m_Ext848Values is set. A map that already exists is selected instead of being added a second
    ''' time.
    ''' </summary>
    Private Sub cmdAddItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAddItem.Click
        Try

            'Initialize the code map entry mode
            Dim tOldMap As dbCodeMap
            If (cboControl.SelectedItem Is Nothing) Then
                tOldMap = Nothing
            Else

                'Clone the currently selected item
                tOldMap = CType(cboControl.SelectedItem, dbCodeMap).Clone()

                'Force a null code map if the selected code map shouldn't allow editing
                If (Not tOldMap.AllowEdit) Then
                    ' A map that does not allow editing is not passed in, so the dialog starts
                    ' empty instead of editing it.
                    tOldMap = Nothing
                End If
            End If

            'Get the new code map
            Dim tNewMap As dbCodeMap = Nothing
            Dim tDlg As New frmAddCodeMap()
            tDlg.AllowServer = True
            tDlg.AllowHybrid = m_Ext848Values
            tDlg.AllowVirtual = m_Ext848Values
            tDlg.EntryMode = CodeMapModes.ControlItem
            tDlg.MappedItem = tOldMap
            If (tDlg.ShowDialog() = DialogResult.OK) Then
                If (tDlg.MappedItem IsNot Nothing) Then
                    ' The result is cloned before the dialog is disposed, so the map kept here
                    ' does not belong to the dialog.
                    tNewMap = tDlg.MappedItem.Clone()
                End If
            End If

            'Dispose form
            tDlg.Dispose()
            tDlg = Nothing

            'Handle valid output
            If (Not tNewMap Is Nothing AndAlso tNewMap.DialCode.Length > 0 And tNewMap.Index >= 0) Then

                'Initialize tracking variables
                Dim tExists As Boolean = False
                ' A new map is handled only if it is not Nothing, has a non-empty DialCode and has
                ' Index >= 0. Duplicates are matched on CodeString, not on DialCode.
                Dim tDialCode As String = tNewMap.CodeString

                'Check for a duplicate dial code in the list
                If (cboControl.Items.Count > 0) Then
                    ' An item counts as a duplicate only when both CodeString and MapFormat match.
                    ' The same code with a different format is added as a separate entry.
                    For tLoop As Integer = 0 To cboControl.Items.Count - 1

                        'Compare the two items
                        If (CType(cboControl.Items(tLoop), dbCodeMap).CodeString = tDialCode AndAlso _
                            CType(cboControl.Items(tLoop), dbCodeMap).MapFormat = tNewMap.MapFormat) Then

                            'Select the duplicate item and update the info state
                            cboControl.SelectedIndex = tLoop
                            ' Setting SelectedIndex raises cboControl_SelectedIndexChanged. That
                            ' marks the form changed and refreshes the control warning, just as a
                            ' user pick would.
                            tExists = True
                            Exit For
                        End If
                    Next
                End If

                'Create a new item if it doesn't exist
                If (Not tExists) Then

                    'Remove the missing item if it exists
                    RemoveMissingCtrl()

                    'Add the new item
                    Dim tCountdownIndex As Integer = cboControl.Items.Add(tNewMap)
                    ' Items.Add returns the new position. RemoveMissingCtrl runs just before the
                    ' add, and the new position then becomes m_MissingCtrlIndex.
                    If (tCountdownIndex >= 0) Then
                        m_MissingCtrlIndex = tCountdownIndex
                        cboControl.SelectedIndex = tCountdownIndex
                    End If

                End If

            End If

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' ApplyChanges returns a Boolean, but this button ignores it. Any reporting of failure is left
    ''' to ApplyChanges.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdApply.Click
        Try

            'Apply changes
            ApplyChanges()

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Cancel restores the screen by reloading with LoadData(False, False), the same call used
    ''' after a tab switch, rather than resetting each control.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Try

            'Reload data
            LoadData(False, False)

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Each uncheck raises lvGroups_ItemCheck and lvGroups_ItemChecked. ItemCheck only blocks new
    ''' checks, so every uncheck goes through, and ItemChecked marks the form changed.
    ''' </summary>
    Private Sub cmdClearGroups_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClearGroups.Click
        Try

            'Loop for each item in the list
            For Each tItem As ListViewItem In lvGroups.Items

                'Clear the checked state of the item
                If (tItem.Checked) Then
                    tItem.Checked = False
                End If

            Next

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Moving the card selection raises cboCardNum_SelectedIndexChanged, which may refuse the move
    ''' and restore the old card. With 3 cards and index 2 selected, 2 &lt; 2 fails and nothing
    ''' moves. With nothing selected (-1), the first card is chosen.
    ''' </summary>
    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNext.Click
        Try

            'Get the current selected index
            Dim tIndex As Integer = cboCardNum.SelectedIndex

            'Change the index if possible
            If (tIndex < cboCardNum.Items.Count - 1) Then
                cboCardNum.SelectedIndex = tIndex + 1
            End If

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Index 0 or -1 leaves the selection as it is. Any other index moves back one card through the
    ''' same change handler as Next.
    ''' </summary>
    Private Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPrevious.Click
        Try

            'Get the current selected index
            Dim tIndex As Integer = cboCardNum.SelectedIndex

            'Change the index if possible
            If (tIndex > 0) Then
                cboCardNum.SelectedIndex = tIndex - 1
            End If

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Pending edits are applied first so the copy starts from what is on screen. If ApplyChanges
    ''' returns False, nothing is opened. The cursor is reset in Finally on every path, including
    ''' early exits.
    ''' </summary>
    Private Sub cmdCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCopy.Click
        Try

            'Apply any current changes
            If (ApplyChanges()) Then

                'Ensure the current input is valid
                If (Not HaveValidInput()) Then
                    MsgBox("Settings cannot be copied from the input at this time.", MsgBoxStyle.Exclamation, "Data Error")
                Else

                    'Update the visual state
                    Cursor = Cursors.WaitCursor

                    'Show the form
                    Dim tForm As New frmCopySettings()
                    ' A single-input copy identifies the source by both m_BaseIndex and
                    ' m_InputNum.
                    tForm.CopyType = frmCopySettings.CopyTypes.CopyInputSingle
                    tForm.MacNum = m_MacNum
                    tForm.BaseIndex = m_BaseIndex
                    tForm.ItemNum = m_InputNum
                    tForm.ShowDialog()
                    tForm.Dispose()

                End If
            End If

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Copying the configuration checks HaveValidBase rather than HaveValidInput, and passes only
    ''' the base index with no input number.
    ''' </summary>
    Private Sub cmdCopyConfig_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCopyConfig.Click
        Try

            'Apply any current changed
            If (ApplyChanges()) Then

                'Ensure the current input is valid
                If (Not HaveValidBase()) Then
                    MsgBox("The input configuration cannot be copied at this time.", MsgBoxStyle.Exclamation, "Data Error")
                Else

                    'Update the visual state
                    Cursor = Cursors.WaitCursor

                    'Show the form
                    Dim tForm As New frmCopySettings()
                    tForm.CopyType = frmCopySettings.CopyTypes.CopyInputConfig
                    tForm.MacNum = m_MacNum
                    tForm.BaseIndex = m_BaseIndex
                    tForm.ShowDialog()
                    tForm.Dispose()

                End If

            End If

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Picking the default channel goes through SelectChannelNum. A resulting change in cboChannel
    ''' resets the VOX info state and recolours lblChannel in its own handler.
    ''' </summary>
    Private Sub cmdDefaultChannel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDefaultChannel.Click
        Try

            'Get the default channel number
            Dim tChannelNum As Integer = GetDefaultChannelNum()

            'Select the default channel
            SelectChannelNum(tChannelNum)

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The button does nothing unless m_Use848Values was set for this device.
    ''' </summary>
    Private Sub cmdDefaults_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDefaults.Click
        Try

            'Ignore if not allowed
            If (Not m_Use848Values) Then Exit Sub

            'Load defaults
            Load848Defaults()

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Attaches or detaches the current input from the default channel through ChangeAutoLinkState.
    ''' This runs only for devices with serial cards, and only after pending edits have been applied
    ''' and the input checks as valid.
    ''' </summary>
    Private Sub cmdLink_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdLink.Click
        Try

            'Check if allowed
            If (Not m_HasSerialCards) Then Exit Sub
            If (Not ApplyChanges()) Then Exit Sub

            'Ensure the change is possible
            Dim tActionStr As String
            If (Not HaveValidInput()) Then
                tActionStr = "Changes to the input cannot be made at this time."
                MsgBox(tActionStr, MsgBoxStyle.Exclamation, "Data Error")
                Exit Sub
            End If

            'Declare variables
            Dim tDetachFlag As Boolean
            Dim tDefChoice As MsgBoxResult

            'Check if the input is currently attached
            tDetachFlag = CBool(cmdLink.Tag)

            'Determine the desired action
            If (tDetachFlag) Then

                'Handle permissions
                If (Not m_HasDetachInputs) Then
                    tActionStr = "The current input could not be detached at this time."
                    MsgBox(tActionStr, MsgBoxStyle.Exclamation, "Data Error")
                    ' Without detach permission the choice is forced to No, so the Yes branch
                    ' below is skipped after the message.
                    tDefChoice = Microsoft.VisualBasic.MsgBoxResult.No
                Else

                    'Initialize the message box
                    tActionStr = "Detach the current input from the default channel?"
                    tDefChoice = MsgBox(tActionStr, MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, "Detach Input")

                End If

            Else

                'Initialize the message box
                tActionStr = "Attach the current input to the default channel?"
                tDefChoice = MsgBox(tActionStr, MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, "Attach Input")

            End If

            'Handle Yes choice only
            If (tDefChoice = MsgBoxResult.Yes) Then

                'Change the auto link state
                If (ChangeAutoLinkState(Not tDetachFlag)) Then

                    'Refresh values
                    LoadData(False, False)

                Else
                    If (tDetachFlag) Then
                        tActionStr = "The current input could not be detached at this time."
                    Else
                        tActionStr = "The current input could not be attached at this time."
                    End If
                    MsgBox(tActionStr, MsgBoxStyle.Exclamation, "Data Error")

                End If

            End If

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Supervision is edited for the input base, using m_BaseIndex, with SupervisionTypes.Input,
    ''' after pending edits are applied and the input checks as valid.
    ''' </summary>
    Private Sub cmdSuperSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSuperSettings.Click
        Try

            'Apply any current changes
            If (ApplyChanges()) Then

                'Ensure the current input is valid
                If (Not HaveValidInput()) Then
                    MsgBox("Supervision settings cannot be modified at this time.", MsgBoxStyle.Exclamation, "Data Error")
                Else

                    'Update the visual state
                    Cursor = Cursors.WaitCursor

                    'Show the form
                    Dim tForm As New frmSupervision()
                    tForm.MacNum = m_MacNum
                    tForm.ItemIndex = m_BaseIndex
                    tForm.SuperType = SupervisionTypes.Input
                    tForm.ShowDialog()
                    tForm.Dispose()

                End If
            End If

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Cancelling Deselecting keeps the user on the current tab when HandleItemSwitched does not
    ''' allow leaving it.
    ''' </summary>
    Private Sub TabControl1_Deselecting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TabControl1.Deselecting
        Try

            'Ensure changes are handled
            If (Not HandleItemSwitched()) Then e.Cancel = True

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Tab changes made while m_IgnoreClicks is set do not reload, which avoids a nested LoadData
    ''' during loading.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Try

            'Reload data
            If (Not m_IgnoreClicks) Then LoadData(False, False)

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Changes the code makes itself are ignored. A user change is compared with m_LastCardNum, and
    ''' -1 stands for no selection. If HandleItemSwitched refuses, the previous card is selected
    ''' again with clicks ignored, so this handler does not run again for that change. The reload is
    ''' skipped only when that restore works; otherwise the new card is loaded.
    ''' </summary>
    Private Sub cboCardNum_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboCardNum.SelectedIndexChanged
        Try

            'Ensure acceptable
            If (m_IgnoreClicks) Then Exit Sub

            'Get the current selected number
            Dim tCardNum As Integer
            If (cboCardNum.SelectedIndex >= 0) Then
                tCardNum = CType(cboCardNum.SelectedItem, clsItemForList).ItemVal
            Else
                tCardNum = -1
            End If

            'Ensure a difference exists
            If (tCardNum = m_LastCardNum) Then Exit Sub

            'Initialize variables
            Dim tReload As Boolean
            tReload = True

            'Handle switch changes
            If (Not HandleItemSwitched()) Then

                'Selection could not be made
                Try
                    m_IgnoreClicks = True
                    If (modUtility.SelectComboByValue(cboCardNum, m_LastCardNum)) Then
                        tReload = False
                    End If
                Catch tExp As Exception
                    Trace.WriteLine(tExp.ToString())
                Finally
                    m_IgnoreClicks = False
                End Try

            End If

            'Reload data
            If (tReload) Then LoadData(False, True)

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' lblChannel starts as ControlText and is set in Finally, so any exception still leaves a
    ''' normal colour. It turns FAIL_COLOR only when the selected entry is the tracked missing
    ''' channel. The VOX info is reset only for user changes.
    ''' </summary>
    Private Sub cboChannel_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboChannel.SelectedIndexChanged
        Dim tLabelColor As Color = SystemColors.ControlText
        Try
            'Update the visual state
            If (Not m_IgnoreClicks) Then SetVOXInfoState(False, -1)

            'Update the channel number if selected
            If (m_MissingChnlIndex >= 0) Then
                If (cboChannel.SelectedIndex = m_MissingChnlIndex) Then
                    tLabelColor = FAIL_COLOR
                End If
            End If

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        Finally
            lblChannel.ForeColor = tLabelColor
        End Try
    End Sub

    ''' <summary>
    ''' A user pick marks the form changed and refreshes the warning for the selected control map.
    ''' </summary>
    Private Sub cboControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboControl.SelectedIndexChanged
        Try
            If (m_IgnoreClicks) Then Exit Sub

            'Update the applied state
            SetChangedState(True)

            'Update the control visual state
            SetupControlWarning()

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Changing the function reshapes the visible controls through SetupForFunction and clears any
    ''' VOX info shown for the old function.
    ''' </summary>
    Private Sub cboFunction_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboFunction.SelectedIndexChanged
        Try

            'Ignore if set
            If (m_IgnoreClicks) Then Exit Sub

            'Update the applied state
            SetChangedState(True)

            'Update the visual state
            SetupForFunction()

            'Reset controls
            SetVOXInfoState(False, -1)

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Unlike other edits, a configuration change is written at once rather than on Apply. It runs
    ''' only for a user change, on a config-based style, and on a sample or user-defined device.
    ''' Every write shares one transaction. Each step runs only while tFinalTrans is still True, so
    ''' the first failure skips the rest and ends in rollback. The screen is reloaded after every
    ''' attempt, so a failure brings back the stored configuration.
    ''' </summary>
    Private Sub cboInputConfig_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboInputConfig.SelectedIndexChanged
        Dim tHasSampleDevice As Boolean

        Dim tFinalTrans As Boolean
        Dim tCommitFlag As Boolean
        Dim tConfigValue As Integer
        Dim tLockList As List(Of String) = Nothing
        Dim tConfiguredFlag As Boolean
        Dim tSuperFlag As Boolean
        Dim tExtSuperList As List(Of String) = Nothing
        Dim tInputBase As dbInputChannel = Nothing
        Dim tUpdateReqd As Boolean
        Dim tCursorChanged As Boolean
        Dim tTransactID As String = ""

        Try

            'Abort if ignoring clicks or if not style based
            If Not m_IgnoreClicks And StyleUsesConfig(m_ConfigStyle) Then

                'Update the visual state
                tHasSampleDevice = DeviceInfo.IsSampleDevice(m_MacNum)
                If (tHasSampleDevice Or m_UserDefined) Then

                    'Initialize variables
                    tFinalTrans = True
                    tCommitFlag = False
                    tUpdateReqd = False

                    'Get the selected value
                    Cursor = Cursors.WaitCursor
                    tCursorChanged = True
                    ' A matching value ends here with no transaction and no reload.
                    tConfigValue = CType(cboInputConfig.SelectedItem, clsItemForList).ItemVal

                    'Ignore if same
                    If (tConfigValue <> m_InputConfig) Then

                        'Start the transaction
                        If (dbAccess.Transaction_Begin(tTransactID)) Then

                            'Update the input config
                            If (tFinalTrans) Then
                                ' The box-level value is written only for a single-config style
                                ' that is not user defined. The properties write below happens for
                                ' every single-config style.
                                If (m_UserDefined = False And m_ConfigStyle = DeviceEnums.InputConfigStyles.SingleConfig) Then
                                    If (dbAccess.Boxes_SetInputConfig(m_MacNum, tConfigValue) = False) Then tFinalTrans = False
                                End If
                            End If

                            'Perform properties operation
                            If (tFinalTrans) Then
                                If (m_ConfigStyle = DeviceEnums.InputConfigStyles.SingleConfig) Then
                                    If (dbAccess.Properties_SetInputConfig(m_MacNum, tConfigValue)) Then
                                        ' An update-required flag is raised only for a
                                        ' user-defined device that is not a sample device. The
                                        ' same condition applies after the base write.
                                        If (Not tHasSampleDevice And m_UserDefined) Then tUpdateReqd = True
                                    Else
                                        tFinalTrans = False
                                    End If
                                End If
                            End If

                            'Update input base if used
                            If (tFinalTrans) Then
                                ' The input base record is written for multi-config styles, or
                                ' when supervision is kept on the base.
                                If (m_ConfigStyle = DeviceEnums.InputConfigStyles.MultiConfig Or m_SuperStyle = SuperviseStyles.Base) Then

                                    'Lookup to get (or create) input base
                                    If (dbAccess.InputChannels_GetItem(tInputBase, m_MacNum, m_BaseIndex)) Then
                                        tInputBase.Channel = GetDefaultChannelNum(True)
                                    Else
                                        tInputBase = New dbInputChannel
                                        InitDefaults(tInputBase, m_BaseIndex, m_NumChannels)
                                        tInputBase.MacNum = m_MacNum
                                    End If

                                    'Update the values
                                    tInputBase.InputConfig = tConfigValue
                                    ' Supervised is True only in Base supervision style with a
                                    ' config other than 255, and then follows chkSuperInputBase.
                                    ' For example, Base style, config 3 and the box checked give
                                    ' True. Config 255 gives False.
                                    If (m_SuperStyle <> SuperviseStyles.Base) Then
                                        tInputBase.Supervised = False
                                    Else
                                        If (tConfigValue = 255) Then
                                            tInputBase.Supervised = False
                                        Else
                                            tInputBase.Supervised = chkSuperInputBase.Checked
                                        End If
                                    End If

                                    'Write the database
                                    If (tFinalTrans) Then
                                        If (dbAccess.InputChannels_AddEdit(tInputBase) = False) Then
                                            tFinalTrans = False
                                        Else
                                            If (Not tHasSampleDevice And m_UserDefined) Then tUpdateReqd = True
                                        End If
                                    End If

                                    'Update the channels of the inputs using this base
                                    If (tFinalTrans) Then
                                        ' When the style takes its channel from the base, every
                                        ' input of this base is given the base's channel.
                                        If (UseChannelFromBase(m_ConfigStyle)) Then
                                            If (dbAccess.Inputs_SetMultiChannels(m_MacNum, m_BaseIndex, tInputBase.Channel) = False) Then tFinalTrans = False
                                        End If
                                    End If
                                End If
                            End If

                            'Synchronize configuration and internal tables
                            If (tFinalTrans) Then
                                Dim tBaseNum As Integer
                                ' Multi-config passes the current base index and other styles pass
                                ' -1. tCommitFlag comes back from the sync and can raise the
                                ' update-required flag for a device that is not a sample device.
                                If (m_ConfigStyle = DeviceEnums.InputConfigStyles.MultiConfig) Then tBaseNum = m_BaseIndex Else tBaseNum = -1
                                If (dbAccess.Inputs_SynchConfiguration(m_MacNum, m_FeatSet, tBaseNum, tCommitFlag) = False) Then
                                    tFinalTrans = False
                                Else
                                    If (Not tHasSampleDevice And tCommitFlag) Then tUpdateReqd = True
                                End If
                            End If

                            'Update the supervision list
                            If (tFinalTrans) Then
                                Dim tBaseNum As Integer

                                'Update the super list
                                If (m_ConfigStyle = DeviceEnums.InputConfigStyles.MultiConfig) Then tBaseNum = m_BaseIndex Else tBaseNum = -1
                                ' tExtSuperList and tSuperFlag come back from the sync. They are
                                ' used only after a successful commit, to flag list updates on the
                                ' main form.
                                If (dbAccess.ExtSuperList_Synchronize(m_MacNum, tBaseNum, tExtSuperList, tSuperFlag) = False) Then tFinalTrans = False

                            End If

                            'Update the lockdown list
                            If (tFinalTrans) Then
                                If (dbAccess.Lockdown_Synchronize(m_MacNum, tLockList, tConfiguredFlag) = False) Then tFinalTrans = False
                            End If

                            'Handle update required state
                            If (tFinalTrans) Then
                                If (tUpdateReqd) Then
                                    ' The update-required flag is written in the same transaction,
                                    ' so it is rolled back together with the other writes.
                                    If (dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False) Then tFinalTrans = False
                                End If
                            End If

                            'End the transaction
                            If (tFinalTrans) Then
                                ' The commit result decides success, so a failed commit is
                                ' reported just like a failed step.
                                tFinalTrans = dbAccess.Transaction_Commit()
                            Else
                                dbAccess.Transaction_Rollback()
                            End If

                        Else
                            tFinalTrans = False
                        End If

                        'Handle success
                        If (tFinalTrans) Then

                            'Update the stored value
                            m_InputConfig = tConfigValue

                            'Update the main update requirement
                            If (tUpdateReqd) Then frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)

                            'Update the code map change requirement for this device
                            If (tSuperFlag) Then frmMaine.DefInstance.SetListUpdateRequired(True, tExtSuperList)
                            If (tConfiguredFlag) Then frmMaine.DefInstance.SetListUpdateRequired(True, tLockList)

                        Else
                            Cursor = Cursors.Default
                            MsgBox("Unable to switch to the selected Input Configuration.", MsgBoxStyle.Exclamation, "Data Error")
                        End If

                        'Reload the current input data
                        LoadData(True, True)
                    End If
                End If
            End If

        Catch tExp As Exception
            ' An exception rolls back this form's transaction by id, then traces the error. The
            ' cursor is reset in Finally only if it was changed.
            dbAccess.Transaction_Rollback(tTransactID)
            Trace.WriteLine(tExp.ToString())
        Finally
            If (tCursorChanged) Then Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Changing the protocol marks the form changed and lets SetupSMValidate update the related
    ''' controls.
    ''' </summary>
    Private Sub cboSMProtocol_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboSMProtocol.SelectedIndexChanged
        Try
            If (m_IgnoreClicks) Then Exit Sub

            'Update the applied state
            SetChangedState(True)

            'Update the visual state
            SetupSMValidate()

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' A user toggle marks the form changed, and SetupBootDelay then updates the controls that
    ''' depend on the box.
    ''' </summary>
    Private Sub chkBootDelay_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkBootDelay.CheckedChanged
        Try

            'Ignore if set
            If (m_IgnoreClicks) Then Exit Sub

            'Update the applied state
            SetChangedState(True)

            'Update the visual state
            SetupBootDelay()

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the boot delay: mark the form changed, then SetupDNDDuration updates the
    ''' dependent controls.
    ''' </summary>
    Private Sub chkDNDDuration_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkDNDDuration.CheckedChanged
        Try

            'Ignore if set
            If (m_IgnoreClicks) Then Exit Sub

            'Update the applied state
            SetChangedState(True)

            'Update the visual state
            SetupDNDDuration()

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern: mark the form changed, then SetupDNDNotify updates the dependent controls.
    ''' </summary>
    Private Sub chkDNDNotify_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkDNDNotify.CheckedChanged
        Try

            'Ignore if set
            If (m_IgnoreClicks) Then Exit Sub

            'Update the applied state
            SetChangedState(True)

            'Update the visual state
            SetupDNDNotify()

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' This checkbox does not check m_IgnoreClicks or mark the form changed. Its value is read by
    ''' the configuration handler when the input base is written, and here it only refreshes the
    ''' supervision button.
    ''' </summary>
    Private Sub chkSuperInputBase_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkSuperInputBase.CheckedChanged
        Try

            'Update visual state
            SetupSuperButton()

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The 848 and standard validity delay boxes each have their own Setup routine but follow the
    ''' same pattern as the other checkboxes.
    ''' </summary>
    Private Sub chkValidityDelay848_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkValidityDelay848.CheckedChanged
        Try

            'Ignore if set
            If (m_IgnoreClicks) Then Exit Sub

            'Update the applied state
            SetChangedState(True)

            'Update the visual state
            SetupValidityDelay848()

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' A user toggle marks the form changed, and SetupValidityDelayStnd then updates the dependent
    ''' controls.
    ''' </summary>
    Private Sub chkValidityDelayStnd_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkValidityDelayStnd.CheckedChanged
        Try

            'Ignore if set
            If (m_IgnoreClicks) Then Exit Sub

            'Update the applied state
            SetChangedState(True)

            'Update the visual state
            SetupValidityDelayStnd()

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Allows at most five checked groups. ItemCheck fires before the change, so CheckedItems does
    ''' not yet include this item. With five already checked, a sixth check is turned back to
    ''' Unchecked. Unchecking is never blocked.
    ''' </summary>
    Private Sub lvGroups_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles lvGroups.ItemCheck
        Try

            'Check flags
            If (m_IgnoreClicks) Then Exit Sub

            'Check state
            If (e.NewValue = CheckState.Checked) Then

                'Check if the maximum is reached
                If (lvGroups.CheckedItems.Count >= 5) Then

                    'Cancel the change
                    e.NewValue = CheckState.Unchecked
                    Exit Sub
                End If

            End If

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' ItemChecked fires after the new state is set, so this is where a user change to the groups
    ''' marks the form changed.
    ''' </summary>
    Private Sub lvGroups_ItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs) Handles lvGroups.ItemChecked
        Try

            'Check flags
            If (m_IgnoreClicks) Then Exit Sub

            'Update the apply state
            SetChangedState(True)

        Catch tExp As Exception
            Trace.WriteLine(tExp.ToString())
        End Try
    End Sub

#End Region

End Class
