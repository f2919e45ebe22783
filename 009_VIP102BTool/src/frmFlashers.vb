''' <summary>
''' Displays and edits the flasher settings of one box, with one tab page per flasher and the tab
''' index used as the flasher number. On load the form reads the box record to work out which
''' features the device and its version support, builds that many tabs, shows or hides the matching
''' controls and then loads the selected flasher's record. Leaving a tab saves pending edits through
''' SaveData, and selecting a tab reloads through LoadData(False). The m_IgnoreClicks flag stops
''' control events from marking data as changed while the code fills controls itself. m_InfoChanged,
''' set only through SetChangedState, decides whether a save does anything at all.
''' </summary>
Friend Class frmFlashers
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Flasher numbers start at 0, so -1 can never match a tab index; HaveValidFlasher treats
    ''' anything above this as a real flasher.
    ''' </summary>
    Private Const NO_FLASH As Integer = -1                      'to denote no flasher defined for this tabpage
    ''' <summary>
    ''' Shared, so the value outlives this form instance; the next time the form opens for the same
    ''' box, InitializeTabs compares against it to reselect the last viewed flasher.
    ''' </summary>
    Private Shared m_LastMacNum As String = ""                  'to keep track of form settings
    ''' <summary>
    ''' Shared tab index of the last flasher shown, written in SetCurrentFlasher's Finally block and
    ''' range-checked against the new tab count before it is reused.
    ''' </summary>
    Private Shared m_LastFlash As Integer = 0

    ''' <summary>
    ''' Must be set through MacNum before the form loads, because LoadData(True) in the Load handler
    ''' reads the box and flasher records with it.
    ''' </summary>
    Private m_MacNum As String = ""                             'current box MAC address
    Private m_FlashNum As Integer = NO_FLASH                    'current flasher tabpage
    ''' <summary>
    ''' Set from the device type in LoadData and passed to InitDefaults, so that defaults for a
    ''' missing or newly saved record match the device's style.
    ''' </summary>
    Private m_FlashStyle As VoipDeviceInfo.DeviceEnums.FlashStyles = 0
    Private m_CanUseGroups As Boolean = False                   'can the current flasher use groups
    Private m_CanFlashAudio As Boolean = False                  'can the current flasher flash audio pages
    Private m_CanFlashText As Boolean = False                   'can the current flasher flash text pages
    Private m_CanFlashOnCalls As Boolean = False                'can the current flasher flash on intercom calls
    ''' <summary>
    ''' Only SetChangedState writes this; while it is False, SaveData returns True without touching
    ''' the database.
    ''' </summary>
    Private m_InfoChanged As Boolean = False                    'have changes been made
    ''' <summary>
    ''' Event handlers exit early while this is True, so programmatic changes to checks, combos and
    ''' the selected tab do not mark the data as changed or trigger saves and reloads.
    ''' </summary>
    Private m_IgnoreClicks As Boolean = False                   'currently changing data - don'y fire change events
    ''' <summary>
    ''' The three original tops are captured once at load, so SetStyleControls can put the text-page
    ''' controls back after moving them up into the audio row.
    ''' </summary>
    Private m_OrigTextCheckTop As Integer = 0                   'original top position of the text page check box
    Private m_OrigTextLabelTop As Integer = 0                   'original top position of the text page label
    Private m_OrigTextComboTop As Integer = 0                   'original top position of the text page combobox
    ''' <summary>
    ''' Tracks the current scale factor, which SetTabPageSize and SetupButtonImages use to size the
    ''' tabs and pick the button images.
    ''' </summary>
    Private m_Scaler As GuiScaler = New GuiScaler()


    ''' ----------------------------------------------------------------------------
    ''' <summary>
    '''     scale the control and its child controls
    ''' </summary>
    ''' <param name="factor">
    '''     scaling factor
    ''' </param>
    ''' <param name="specified">
    '''     bounds scaling specified
    ''' </param>
    ''' <remarks>
    ''' </remarks>
    ''' ----------------------------------------------------------------------------
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        ' The base scaling runs first so the children are resized; then the scaler records the new
        ' factor, and only after that are the images chosen for it.
        Try
            'let the .net framework do the normal scaling and scale the children
            MyBase.ScaleControl(factor, specified)

            'adjust the current scale factor
            m_Scaler.AdjustCurrentFactor(factor)

            'select the correct images for the current scale factor
            SetupButtonImages()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Load order matters: the original tops are captured before SetStyleControls can move the
    ''' controls, and the priority lists are filled before LoadFlasherData selects values in them.
    ''' </summary>
    Private Sub frmFlashers_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' m_IgnoreClicks stays True for the whole load, so setting the tab SelectedIndex inside
        ' InitializeTabs does not fire the Deselecting save or the SelectedIndexChanged reload;
        ' LoadData loads the flasher itself instead.
        Try
            m_IgnoreClicks = True

            'save the original locations before scaling is applied
            StoreOrigLocations()

            'fill the priority lists
            FillPriorityLists()

            ' Starts with Apply and Cancel disabled and the main form told that nothing is
            ' pending.
            SetChangedState(False)

            'hide all main controls
            HideAllControls()

            'fill with current data - set the tab pages
            LoadData(True)


        Catch ex As Exception
            ' Any failure is only traced, and the Finally block still re-enables event handling.
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    '********************************************************************************************************
    '*  guts
    '********************************************************************************************************

    Public Property MacNum() As String
        Get
            MacNum = m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

    '********************************************************************************************************
    '*  buttons, checks, combos
    '********************************************************************************************************

    Private Sub cmdAllFlash_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAllFlash.Click
        ' Turns on every supported page type at the lowest priority, index 0, which is value 0.
        ' That is exactly the state in which SetAlwaysState disables this button, so after a click
        ' it greys itself out.
        Try
            m_IgnoreClicks = True
            ' Unsupported modes are left alone, so their hidden controls keep whatever values they
            ' already had.
            If m_CanFlashAudio Then
                chkAudioPage.Checked = True
                SelectMinAudio()
            End If
            If m_CanFlashText Then
                chkTextPage.Checked = True
                SelectMinText()
            End If
            ' Events are suppressed here, so the enable states and the changed flag that the
            ' CheckedChanged handlers would normally update are refreshed by hand.
            SetCheckedStates()
            SetAlwaysState()
            SetChangedState(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' On failure ApplyChanges has already told the user, so the result is not used here.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            ApplyChanges()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the edits by reloading the current flasher from the database; LoadData's Finally block
    ''' then clears the changed state. The box-level setup is not repeated.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            LoadData(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The current tab is saved first so the copy dialog works from stored data; if the save fails,
    ''' nothing is copied.
    ''' </summary>
    Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
        Try
            'save the current tab
            If ApplyChanges() Then

                'don't bother if no valid flasher
                If HaveValidFlasher() = False Then
                    MsgBox("Settings cannot be copied from the flasher at this time.", MsgBoxStyle.Exclamation, "Data Error")
                Else
                    ' The wait cursor is reset in Finally, so it is restored even if the dialog
                    ' throws.
                    Me.Cursor = Cursors.WaitCursor
                    Dim CopyForm As New frmCopySettings
                    With CopyForm
                        .CopyType = frmCopySettings.CopyTypes.CopyFlasher
                        .MacNum = m_MacNum
                        .ItemNum = m_FlashNum
                        .ShowDialog()
                        .Dispose()
                    End With
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Pending edits are saved before the flash groups dialog opens, so that dialog sees the
    ''' current UseGroups setting in the database.
    ''' </summary>
    Private Sub cmdFlashers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFlashers.Click
        Try
            If ApplyChanges() Then
                Dim GroupForm As New frmFlashGroups
                GroupForm.ShowDialog()
                GroupForm.Dispose()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub chkFlashOnCalls_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFlashOnCalls.CheckedChanged
        Try
            If m_IgnoreClicks Then Exit Sub
            SetChangedState(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Switching group use swaps the group panel and the priority panel before the form is marked
    ''' as changed.
    ''' </summary>
    Private Sub chkUseGroups_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUseGroups.CheckedChanged
        Try
            If m_IgnoreClicks Then Exit Sub
            SetGroupStates()
            SetChangedState(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both page checks: it enables or disables the matching priority controls
    ''' and updates the all-flash button.
    ''' </summary>
    Private Sub MainStates_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAudioPage.CheckedChanged, chkTextPage.CheckedChanged
        Try
            If m_IgnoreClicks Then Exit Sub
            SetCheckedStates()
            SetAlwaysState()
            SetChangedState(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Priority changes only affect the all-flash button state and the changed flag.
    ''' </summary>
    Private Sub PriorityChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTextPriority.SelectedIndexChanged, cboAudioPriority.SelectedIndexChanged
        Try
            If m_IgnoreClicks Then Exit Sub
            SetAlwaysState()
            SetChangedState(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '********************************************************************************************************
    '*  other
    '********************************************************************************************************

    Private Sub TabControl1_Deselecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TabControl1.Deselecting
        Dim UserCancel As Boolean

        Try
            If m_IgnoreClicks Then Exit Sub
            ' SaveData returns True when nothing has changed, so a plain tab switch does not
            ' prompt.
            If SaveData(UserCancel) = False Then
                ' UserCancel receives SaveData's MsgShown output; when it is set, the user has
                ' already seen a message, so the switch is simply cancelled.
                If UserCancel Then
                    e.Cancel = True
                Else
                    ' DefaultButton2 makes No the default, so pressing Enter keeps the user on the
                    ' tab with the unsaved data.
                    If (MsgBox("The data for the current flasher could not be saved.  Do you want to continue?", _
                    MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2, "Data Error") = MsgBoxResult.No) Then
                        e.Cancel = True
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Fires after Deselecting has allowed the change; LoadData(False) points m_FlashNum at the new
    ''' tab and shows that flasher's record.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Try
            If m_IgnoreClicks Then Exit Sub
            LoadData(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '********************************************************************************************************
    '*  private stuff
    '********************************************************************************************************

    Private Function ApplyChanges() As Boolean
        Dim Ok As Boolean, MsgShown As Boolean

        Try
            Ok = SaveData(MsgShown)
            If Not Ok And Not MsgShown Then
                MsgBox("The data for the current flasher could not be saved.", MsgBoxStyle.Exclamation, "Data Error")
            End If
            ApplyChanges = Ok
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ApplyChanges = Ok
        End Try
    End Function

    ''' <summary>
    ''' Groups count as used only when the device version supports them; a checked but hidden
    ''' chkUseGroups is ignored.
    ''' </summary>
    Private Function AreGroupsUsed() As Boolean
        Try
            AreGroupsUsed = False
            If m_CanUseGroups Then
                If chkUseGroups.Checked Then AreGroupsUsed = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Fills both combos with 0 to 99 in order, so a combo's SelectedIndex equals its priority
    ''' value. SetAlwaysState relies on this when it tests index 0.
    ''' </summary>
    Private Function FillPriorityLists() As Boolean
        Dim PriorityValue As Integer
        Const MinVal As Integer = 0
        Const MaxVal As Integer = 99

        Try
            cboAudioPriority.BeginUpdate()
            cboTextPriority.BeginUpdate()
            cboAudioPriority.Items.Clear()
            cboTextPriority.Items.Clear()
            For PriorityValue = MinVal To MaxVal
                cboAudioPriority.Items.Add(PriorityValue)
                cboTextPriority.Items.Add(PriorityValue)
            Next
            FillPriorityLists = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillPriorityLists = False
        Finally
            ' Finally always ends the updates started above and selects index 0, so the combos
            ' never stay without a selection even after an error.
            cboAudioPriority.EndUpdate()
            cboTextPriority.EndUpdate()
            SelectMinAudio()
            SelectMinText()
        End Try
    End Function

    ''' <summary>
    ''' A flasher number of 0 or more means a tab is selected; -1 means there is no flasher to load
    ''' or save.
    ''' </summary>
    Private Function HaveValidFlasher() As Boolean
        Try
            HaveValidFlasher = False
            If m_FlashNum > NO_FLASH Then HaveValidFlasher = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Hides both main panels. Used at load and when the box record cannot be read, so that no
    ''' controls for a missing box can be edited.
    ''' </summary>
    Private Function HideAllControls() As Boolean
        Try
            PanelCtrls.Visible = False
            PanelButtons.Visible = False
            HideAllControls = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            HideAllControls = False
        End Try
    End Function

    'use the main dialog tab with minimum adjustments - the flasher number = tab page number
    Private Function InitializeTabs(ByVal NumFlashers As Integer) As Boolean
        Dim Ok As Boolean
        Dim CurrentTab As Integer

        Try
            ' Defaults to the first tab unless a previous selection for the same box can be
            ' restored.
            CurrentTab = 0
            Ok = True

            'adjust the tab control's page count to match the number of flashers
            If SetNumTabs(NumFlashers) = False Then
                Ok = False
            Else

                'if this is the same box AND the current flasher tab page still exists AND 
                'we were viewting one before - restore the current flasher setting
                If TabControl1.TabCount > 0 Then
                    If m_MacNum = m_LastMacNum Then
                        ' Example: if the last view was flasher 3 and the box now has only 2
                        ' flashers, the index fails this check and tab 0 is used.
                        If m_LastFlash >= 0 And m_LastFlash < TabControl1.TabCount Then
                            CurrentTab = m_LastFlash
                        End If
                    End If
                End If
            End If

            'set the current tab page to show the current flasher's info 
            If TabControl1.TabCount > 0 Then
                If CurrentTab >= 0 And CurrentTab < TabControl1.TabCount Then
                    ' This does not fire the tab events, because LoadData has set m_IgnoreClicks.
                    TabControl1.SelectedIndex = CurrentTab
                End If
            End If
            InitializeTabs = Ok
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            InitializeTabs = False
        End Try
    End Function

    '****************************************************************************************
    ' main data load procedure
    '****************************************************************************************
    Public Function LoadData(ByVal InitDevice As Boolean) As Boolean
        Dim OK As Boolean
        Dim CanUseGroups As Boolean
        Dim OldIgnoreFlag As Boolean
        Dim NumFlashers As Integer
        Dim VersionRequired As System.Version

        Try
            OK = True
            ' The previous flag is saved and restored in Finally instead of being cleared, so a
            ' call made while Load has already set it does not switch event handling back on too
            ' early.
            OldIgnoreFlag = m_IgnoreClicks
            m_IgnoreClicks = True
            Cursor = Cursors.WaitCursor

            'if loading the form data, setup the controls
            If InitDevice Then

                'get template from the database
                Dim MyBox As VoipDataAccess.DataItems.dbBox = Nothing
                ' With no box record, all feature flags are cleared and the panels are hidden; the
                ' flasher load below then falls back to defaults.
                If dbAccess.Boxes_GetItem(MyBox, m_MacNum) = False Then
                    OK = False
                    m_CanUseGroups = False
                    m_CanFlashAudio = False
                    m_CanFlashText = False
                    m_CanFlashOnCalls = False
                    m_FlashStyle = VoipDeviceInfo.DeviceEnums.FlashStyles.None

                    'hide all controls
                    HideAllControls()
                Else

                    'see if this version supports device's flasher style features
                    m_CanFlashOnCalls = False
                    ' The box's DevType value indexes the DEVINFO lookup below; the number of tabs
                    ' comes from MyBox.Flashers, not from this variable.
                    NumFlashers = MyBox.DevType

                    VersionRequired = MyBox.GetVersion

                    m_FlashStyle = DEVINFO(NumFlashers).FlashStyle
                    m_CanFlashAudio = VoipDeviceInfo.DeviceInfo.CanFlashAudio(m_FlashStyle)
                    m_CanFlashText = VoipDeviceInfo.DeviceInfo.CanFlashText(m_FlashStyle)
                    ' Group support depends on the box's version as well as its device type.
                    m_CanUseGroups = DEVINFO(NumFlashers).FlashGroups.HasFeature(VersionRequired)

                    ' Flashing on calls is only checked for devices that can flash audio, and it
                    ' needs the box's GB_FlashOnCalls feature set from the database.
                    If m_CanFlashAudio Then
                        Dim FlashFeats As List(Of VoipDeviceInfo.DeviceEnums.FeatureTypes)

                        FlashFeats = New List(Of VoipDeviceInfo.DeviceEnums.FeatureTypes)
                        FlashFeats.Add(VoipDeviceInfo.DeviceEnums.FeatureTypes.GB_FlashOnCalls)

                        Dim MySet As VoipDeviceInfo.FeatureSet = Nothing
                        If dbAccess.Features_GetDeviceSet(MySet, m_MacNum, FlashFeats, False) = False Then
                            OK = False
                        Else
                            m_CanFlashOnCalls = DEVINFO(NumFlashers).FlashOnCalls.HasFeature(MySet, VersionRequired)
                        End If
                    End If

                    'set the tabs
                    If InitializeTabs(MyBox.Flashers) = False Then OK = False

                    'set the style controls
                    If SetStyleControls() = False Then OK = False

                    'show the controls
                    If SetMainControlStates() = False Then OK = False
                End If
            End If

            'set the flasher group button
            If SetCurrentFlasher() = False Then OK = False

            'show current data for a tab control
            If LoadFlasherData() = False Then OK = False
            LoadData = OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            LoadData = False

        Finally
            ' Finally always records the box, brings the panels and enable states into line with
            ' the loaded values, and clears the changed flag. A reload, even a partly failed one,
            ' therefore always leaves the form marked unchanged.
            m_LastMacNum = m_MacNum
            SetGroupStates()
            SetCheckedStates()
            SetAlwaysState()
            SetChangedState(False)
            Me.Cursor = Cursors.Default
            m_IgnoreClicks = OldIgnoreFlag
        End Try
    End Function

    '****************************************************************************************
    ' shows info for the current flasher
    '****************************************************************************************
    Private Function LoadFlasherData() As Boolean
        Dim Ok As Boolean
        Dim Flasher As VoipDataAccess.DataItems.dbFlasher = Nothing

        Try
            Ok = True

            'get template from the database
            If HaveValidFlasher() = False Then
                Ok = False
            Else
                If dbAccess.Flashers_GetItem(Flasher, m_MacNum, m_FlashNum) = False Then Ok = False
            End If

            'if no flasher data exists, use default values
            If Ok = False Or Flasher Is Nothing Then
                Flasher = New VoipDataAccess.DataItems.dbFlasher
                InitDefaults(Flasher, m_FlashStyle)
            End If

            'show data
            chkFlashOnCalls.Checked = Flasher.FlashOnCalls
            ' When the device cannot use groups, the stored flag is ignored so that the priority
            ' controls are shown.
            chkUseGroups.Checked = If(m_CanUseGroups, Flasher.UseGroups, False)
            chkAudioPage.Checked = Flasher.AudioPage
            chkTextPage.Checked = Flasher.TextPage
            ' A stored priority missing from the combo list falls back to index 0 and marks the
            ' load as failed.
            If SelectComboValue(cboAudioPriority, Flasher.AudioPriority) = False Then
                Ok = False
                SelectMinAudio()
            End If
            If SelectComboValue(cboTextPriority, Flasher.TextPriority) = False Then
                Ok = False
                SelectMinText()
            End If
            LoadFlasherData = Ok
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            LoadFlasherData = False
        End Try
    End Function

    ''' <summary>
    ''' Writes the current tab's edits as one transaction: the flasher record, the group deletion
    ''' when groups are off, group validation, and the box's update-required flag. Any failing step
    ''' rolls back all of them. It returns True at once when nothing has changed. Otherwise the
    ''' result is the commit's result, and False when there is no valid flasher or a step fails.
    ''' </summary>
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim Ok As Boolean
        Dim ErrMsg As String = ""
        Dim Flasher As VoipDataAccess.DataItems.dbFlasher = Nothing

        Try
            Ok = True
            ' The result starts as False so that every early exit or exception reports failure
            ' unless a path sets it to True.
            SaveData = False
            MsgShown = False

            'make sure info has changed
            If m_InfoChanged = False Then
                SaveData = True
                Exit Function
            End If

            'make sure we have something to save
            If HaveValidFlasher() = False Then
                Ok = False
                Exit Function
            End If

            'save
            Cursor = Cursors.WaitCursor
            ' The record starts from style defaults, and only the fields the device supports are
            ' copied from the controls; unsupported fields keep their defaults.
            Flasher = New VoipDataAccess.DataItems.dbFlasher
            InitDefaults(Flasher, m_FlashStyle)
            Flasher.MacNum = m_MacNum
            Flasher.FlashNum = m_FlashNum
            ' The check's value is ignored unless flashing on calls is supported.
            If m_CanFlashOnCalls Then Flasher.FlashOnCalls = chkFlashOnCalls.Checked

            'not using groups means modes are in the flasher
            If AreGroupsUsed() Then
                'using groups
                Flasher.UseGroups = True
            Else
                Flasher.UseGroups = False

                'no groups, set modes in the flasher and delete groups
                If m_CanFlashAudio Then
                    Flasher.AudioPage = chkAudioPage.Checked
                    ' SelectedItem holds a boxed Integer added by FillPriorityLists; with no
                    ' selection the default priority is kept.
                    If cboAudioPriority.SelectedIndex >= 0 Then Flasher.AudioPriority = CType(cboAudioPriority.SelectedItem, Integer)
                End If
                If m_CanFlashText Then
                    Flasher.TextPage = chkTextPage.Checked
                    If cboTextPriority.SelectedIndex >= 0 Then Flasher.TextPriority = CType(cboTextPriority.SelectedItem, Integer)
                End If
            End If

            'start
            If dbAccess.Transaction_Begin(ErrMsg) = False Then
                Ok = False
            Else

                'save the data
                If Ok Then
                    If dbAccess.Flashers_AddEdit(Flasher) = False Then Ok = False
                End If

                'remove groups if not needed
                If Ok Then
                    If Flasher.UseGroups = False Then
                        ' When groups are off, this box's group rows are removed in the same
                        ' transaction, so a rollback also keeps them.
                        If dbAccess.FlashGroups_DeleteBox(m_MacNum, True) = False Then Ok = False
                    End If
                End If

                'validate the groups - may have just been saved to disk
                If Ok Then
                    If m_CanUseGroups Then
                        ' Runs only when groups are supported, passing the UseGroups setting and
                        ' its negation.
                        If dbAccess.FlashGroups_Validate(Flasher.UseGroups, Not Flasher.UseGroups) = False Then Ok = False
                    End If
                End If

                'set update required flag
                If Ok Then
                    ' Marks the box as needing an update in the database; the main form is told
                    ' only after the commit succeeds.
                    If dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False Then Ok = False
                End If

                'end
                If Not Ok Then
                    dbAccess.Transaction_Rollback()
                Else
                    SaveData = dbAccess.Transaction_Commit()
                    If SaveData Then
                        ' Keeps the main form's update indicator for this box in step with the
                        ' committed data.
                        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                        ' Clearing the changed state here means the next SaveData on this tab does
                        ' nothing until another edit is made.
                        SetChangedState(False)
                    End If
                End If
            End If
        Catch ex As Exception
            Ok = False
            ' An exception inside the transaction rolls it back; the result stays False.
            dbAccess.Transaction_Rollback(ErrMsg)
            Trace.WriteLine(ex.ToString)
        Finally
            Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Index 0 is priority 0, the lowest value in the list.
    ''' </summary>
    Private Sub SelectMinAudio()
        Try
            If cboAudioPriority.Items.Count > 0 Then
                cboAudioPriority.SelectedIndex = 0
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SelectMinText()
        Try
            If cboTextPriority.Items.Count > 0 Then
                cboTextPriority.SelectedIndex = 0
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Enables the all-flash button only when a supported mode is unchecked or is not at index 0
    ''' (priority 0). Example: audio checked at 0 and text checked at 5 gives IsOff True, so the
    ''' button is enabled. Modes the device cannot flash are ignored.
    ''' </summary>
    Private Sub SetAlwaysState()
        Dim IsOff As Boolean = False

        Try

            'set the always button state
            'it is enabled if the page or text check boxes are not checked
            'or if the audio or text priority levels are not 0
            If m_CanFlashAudio And IsOff = False Then
                If chkAudioPage.Checked = False Then
                    IsOff = True
                Else
                    ' An empty list is never treated as a raised priority.
                    If cboAudioPriority.Items.Count > 0 Then
                        If cboAudioPriority.SelectedIndex <> 0 Then IsOff = True
                    End If
                End If
            End If
            If m_CanFlashText And IsOff = False Then
                If chkTextPage.Checked = False Then
                    IsOff = True
                Else
                    If cboTextPriority.Items.Count > 0 Then
                        If cboTextPriority.SelectedIndex <> 0 Then IsOff = True
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Set in Finally, so the button state is updated even if a check throws.
            cmdAllFlash.Enabled = IsOff
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the main form's pending flag, the Apply and Cancel buttons, and m_InfoChanged in step;
    ''' these four are changed only here.
    ''' </summary>
    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
        Try
            frmMaine.DefInstance.SetChangesPending(ChangedState)
            cmdApply.Enabled = ChangedState
            cmdCancel.Enabled = ChangedState
            m_InfoChanged = ChangedState
            SetChangedState = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetChangedState = False
        End Try
    End Function

    ''' <summary>
    ''' Each priority label and combo is usable only while its page check is ticked; a priority is
    ''' still stored even when its page is off.
    ''' </summary>
    Private Sub SetCheckedStates()
        Try
            lblAudioPriority.Enabled = chkAudioPage.Checked
            cboAudioPriority.Enabled = chkAudioPage.Checked
            lblTextPriority.Enabled = chkTextPage.Checked
            cboTextPriority.Enabled = chkTextPage.Checked
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The selected tab index becomes the flasher number, and -1 means there are no tabs or no
    ''' selection. Finally copies the result into the shared m_LastFlash, so that the next opening
    ''' of the form can restore this tab.
    ''' </summary>
    Private Function SetCurrentFlasher() As Boolean
        Try
            m_FlashNum = NO_FLASH

            'use the tab page settings if exists, else use zero
            If TabControl1.TabCount > 0 Then
                If Not TabControl1.SelectedTab Is Nothing Then
                    m_FlashNum = TabControl1.SelectedIndex
                End If
            End If
            SetCurrentFlasher = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetCurrentFlasher = False
        Finally
            m_LastFlash = m_FlashNum
        End Try
    End Function

    ''' <summary>
    ''' With groups in use the flash modes come from groups, so the priority panel and the all-flash
    ''' button are hidden and the group panel is shown instead.
    ''' </summary>
    Private Sub SetGroupStates()
        Try
            If AreGroupsUsed() Then
                PanelGroups.Visible = True
                PanelPriority.Visible = False
                cmdAllFlash.Visible = False
            Else
                PanelGroups.Visible = False
                PanelPriority.Visible = True
                cmdAllFlash.Visible = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '*********************************************************************************
    ' 
    ' shows/hides the controls based on the flasher style
    '*********************************************************************************
    Private Function SetStyleControls() As Boolean
        Try
            chkFlashOnCalls.Visible = m_CanFlashOnCalls
            chkUseGroups.Visible = m_CanUseGroups

            'set visibility
            chkAudioPage.Visible = m_CanFlashAudio
            lblAudioPriority.Visible = m_CanFlashAudio
            cboAudioPriority.Visible = m_CanFlashAudio
            chkTextPage.Visible = m_CanFlashText
            lblTextPriority.Visible = m_CanFlashText
            cboTextPriority.Visible = m_CanFlashText

            'adjust for audio but not text
            If m_CanFlashAudio Then
                chkTextPage.Top = m_OrigTextCheckTop
                lblTextPriority.Top = m_OrigTextLabelTop
                cboTextPriority.Top = m_OrigTextComboTop
            Else

                'adjust text position to audio location
                chkTextPage.Top = chkAudioPage.Top
                lblTextPriority.Top = lblAudioPriority.Top
                cboTextPriority.Top = cboAudioPriority.Top
            End If

            SetStyleControls = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetStyleControls = False
        End Try
    End Function

    ''' <summary>
    ''' Hides the editing panels when the box has no flashers, since there would be no flasher to
    ''' edit.
    ''' </summary>
    Private Function SetMainControlStates() As Boolean
        Try
            Dim HaveTabs As Boolean = (TabControl1.TabCount > 0)
            PanelCtrls.Visible = HaveTabs
            PanelButtons.Visible = HaveTabs
            SetMainControlStates = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetMainControlStates = False
        End Try
    End Function

    ''' <summary>
    ''' Adds or removes pages at the end until there are NeedCount of them, then renumbers the
    ''' captions 1 to N. Example: with 3 pages and NeedCount 5, pages "4" and "5" are added; with 5
    ''' pages and NeedCount 2, the pages at indexes 4, 3 and 2 are removed and disposed. It returns
    ''' True only when the final count matches.
    ''' </summary>
    Private Function SetNumTabs(ByVal NeedCount As Integer) As Boolean
        Dim Test As Integer, i As Integer, HaveCount As Integer
        Dim RemTab As TabPage

        Try

            'make sure we don't have negatives
            If NeedCount < 0 Then NeedCount = 0

            'add tabs
            HaveCount = TabControl1.TabCount
            If NeedCount > HaveCount Then
                Test = HaveCount + 1
                For i = Test To NeedCount
                    TabControl1.TabPages.Add(i)
                Next
            ElseIf NeedCount < HaveCount Then
                ' Pages are removed from the end backwards, so the indexes still to be removed
                ' stay valid.
                For i = HaveCount To NeedCount + 1 Step -1
                    RemTab = TabControl1.TabPages(i - 1)
                    TabControl1.TabPages.Remove(RemTab)
                    RemTab.Dispose()
                    RemTab = Nothing
                Next
            End If

            'make sure caption is right
            If TabControl1.TabCount <> HaveCount Then
                For i = 1 To TabControl1.TabCount
                    If StrComp(TabControl1.TabPages(i - 1).Text, i) <> 0 Then TabControl1.TabPages(i - 1).Text = i
                Next
            End If
            If TabControl1.TabCount = NeedCount Then
                SetNumTabs = True
            Else
                SetNumTabs = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetNumTabs = False
        Finally
            ' Runs in Finally, so the tab widths are recalculated even after a failure.
            SetTabPageSize()
        End Try
    End Function

    '*********************************************************************************
    ' adjust the page size 
    '*********************************************************************************
    Private Function SetTabPageSize() As Boolean
        Try
            Const SPACING As Integer = 1
            Dim MinWidth As Integer
            Dim MaxWidth As Integer
            Dim TabHeight As Integer
            Dim TabWidth As Integer
            Dim NumTabs As Integer

            'set all the widths the same - gets rid of jiggling when a tab is clicked

            'scale sizes
            MinWidth = m_Scaler.ScaleWidthByCurrent(24)
            MaxWidth = m_Scaler.ScaleWidthByCurrent(45)
            TabHeight = m_Scaler.ScaleHeightByCurrent(18)
            ' With no tabs the maximum width is kept, which also avoids dividing by zero.
            TabWidth = MaxWidth

            'how many tabs
            NumTabs = TabControl1.TabCount

            'if tabs displayed, calculate the new tabpage width and adjust the sides
            If NumTabs > 0 Then
                TabWidth = TabControl1.Width \ NumTabs - m_Scaler.ScaleWidthByCurrent(SPACING)
                If TabWidth < MinWidth Then
                    TabWidth = MinWidth
                ElseIf TabWidth > MaxWidth Then
                    TabWidth = MaxWidth
                End If
            End If

            'set the new tab size
            TabControl1.ItemSize = New Size(TabWidth, TabHeight)
            SetTabPageSize = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetTabPageSize = False
        End Try
    End Function

    ''' ----------------------------------------------------------------------------
    ''' <summary>
    '''     Setup the button images for the current DPI
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' ----------------------------------------------------------------------------
    Private Sub SetupButtonImages()
        Try
            'select the correct images for the current scale factor
            If m_Scaler.UseLargeImages Then
                'set the large images
                cmdApply.Image = My.Resources.ApplyLarge
                cmdCancel.Image = My.Resources.CancelLarge
            Else
                'set the small images
                cmdApply.Image = My.Resources.ApplySmall
                cmdCancel.Image = My.Resources.CancelSmall
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Must run before SetStyleControls first moves the text-page controls; otherwise the moved
    ''' positions would be stored as the originals.
    ''' </summary>
    Private Sub StoreOrigLocations()
        Try
            m_OrigTextCheckTop = chkTextPage.Top
            m_OrigTextLabelTop = lblTextPriority.Top
            m_OrigTextComboTop = cboTextPriority.Top
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
