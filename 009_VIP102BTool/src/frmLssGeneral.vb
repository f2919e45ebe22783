' Edits the stored per-device settings of one box, keyed by MacNum, across four tabs. It shows
' only the tabs and controls that the box's DEVINFO feature flags allow. On Load the tab keys and
' fixed combo lists are built first, then LoadData(True) reads the box record, rebuilds tabs, sets
' visibility, fills the audio and group combos, and copies the selected tab's stored values over
' its defaults. User edits go through SetChangedState to mark the form dirty. Apply, or leaving a
' tab, calls SaveData, which validates only the current tab's fields and writes them in one
' transaction. m_IgnoreClicks silences the change handlers while code, rather than the user,
' updates controls.
Imports System.Text.RegularExpressions
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataItemsLSS
Imports Nortavio.VoipShell

Friend Class frmLssGeneral

#Region "Private Constants"
  ''' <summary>
  ''' These keys are used three ways: as TabPage.Name, as keys into m_TabCache, and, through their
  ''' order in m_TabKeys, as the left-to-right order of the tabs.
  ''' </summary>
  Private Const TabPanel As String = "firepanel"
  Private Const TabPaging As String = "paging"
  Private Const TabCtrl As String = "sysctrl"
  Private Const TabSystem As String = "system"
#End Region

#Region "Private Variables"
  ''' <summary>
  ''' Shared by every instance of the form, so a newly opened form can fall back to the tab last
  ''' shown. SetCurrentTab writes it in its Finally block, and SetupTabsForBox reads it only when
  ''' the previously selected tab is no longer present.
  ''' </summary>
  Private Shared m_LastTab As String
  ''' <summary>
  ''' Name of the selected tab page, or "" when no tab exists. SaveData and the load routines use it
  ''' to decide which tab's fields they read or write.
  ''' </summary>
  Private m_CurrentTab As String
  ''' <summary>
  ''' Fixed tab order. RemoveTabsAfterKey uses the index of a key in this list to find which pages
  ''' must come after it.
  ''' </summary>
  Private m_TabKeys As List(Of String)
  ''' <summary>
  ''' ShowTabPage looks a key up here before creating a page, so each key gets exactly one TabPage
  ''' object for the life of the form.
  ''' </summary>
  Private m_TabCache As Dictionary(Of String, TabPage)

  Private m_MacNum As String
  ''' <summary>
  ''' Index into DEVINFO, or -1 while no valid box record is loaded. Every routine that reads
  ''' DEVINFO first checks that this is &gt;= 0.
  ''' </summary>
  Private m_DevType As Integer
  ''' <summary>
  ''' Set from DEVINFO(m_DevType).ScopeDefs.HasFeature for the box's software version. When False,
  ''' FillAvailableGroups lists only groups whose ScopeID is 0.
  ''' </summary>
  Private m_HasScope As Boolean

  ''' <summary>
  ''' Changed only through SetChangedState. When it is False, SaveData does nothing and returns
  ''' True, so switching tabs with no edits never touches the database.
  ''' </summary>
  Private m_InfoChanged As Boolean
  ''' <summary>
  ''' True while controls are set from code, so their change events neither mark the form dirty nor
  ''' trigger saves. The fill helpers save and restore the previous value, which lets them nest
  ''' inside LoadData without clearing it early.
  ''' </summary>
  Private m_IgnoreClicks As Boolean
#End Region

#Region "Form Handlers"
  ''' <summary>
  ''' The order matters. m_TabKeys must exist before SetupTabsForBox loops over it, and the fixed
  ''' combo lists must be filled before LoadData selects stored values in them. Failures are only
  ''' traced, so the form still opens.
  ''' </summary>
  Private Sub frmLssGeneral_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try
      Call InitializeTabKeys()
      Call SetupControls()
      Call LoadData(True)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub
#End Region

#Region "Public Propertys"
  ''' <summary>
  ''' Must be set before the form loads, because LoadData(True) looks up the box record by this
  ''' value.
  ''' </summary>
  Public Property MacNum() As String
    Get
      Return m_MacNum
    End Get
    Set(ByVal value As String)
      m_MacNum = value
    End Set
  End Property
#End Region

#Region "Control Handlers"
  ''' <summary>
  ''' The Boolean result is discarded. ApplyChanges and SaveData already show any message the user
  ''' needs.
  ''' </summary>
  Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
    Try
      Call ApplyChanges()
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Reloads the current tab from the stored record without re-reading the box, which throws away
  ''' unsaved edits and clears the changed state.
  ''' </summary>
  Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
    Try
      Call LoadData(False)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Changing the function changes which of the primary-ACU and display-all controls apply, so
  ''' visibility is recomputed before the form is marked dirty.
  ''' </summary>
  Private Sub cboCtrlFunction_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
          Handles cboCtrlFunction.SelectedIndexChanged

    Try
      If (Not m_IgnoreClicks) Then
        Call SetupForSelectedFunction()
        Call SetChangedState(True)
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Changing the interface decides which of the serial, IP and silence controls apply, so
  ''' visibility is recomputed before the form is marked dirty.
  ''' </summary>
  Private Sub cboPanelInterface_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
          Handles cboPanelInterface.SelectedIndexChanged

    Try
      If (Not m_IgnoreClicks) Then
        Call SetupForSelectedInterface()
        Call SetChangedState(True)
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' A single handler for every plain value control on the form. Any user edit enables Apply and
  ''' Cancel and tells the main form that changes are pending.
  ''' </summary>
  Private Sub HandleInfoChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
          Handles chkDisplayAll.CheckedChanged, cboEvacAllGroup.SelectedIndexChanged, _
                  cboEvacAllMsg.SelectedIndexChanged, cboPriority.SelectedIndexChanged, cboPanelProtocol.SelectedIndexChanged, _
                  chkUseTamper.CheckedChanged, chkUseKeyDisable.CheckedChanged, chkDisableACFail.CheckedChanged, _
                  chkTrackSilence.CheckedChanged, chkStopStreamOnPage.CheckedChanged, chkPulseRelay.CheckedChanged, _
                  txtPrimACU.TextChanged, txtPanelIP.TextChanged, txtPanelPort.TextChanged, txtPanelSerial.TextChanged, _
                  nudCtrlTimeout.ValueChanged

    Try
      If (Not m_IgnoreClicks) Then
        Call SetChangedState(True)
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub IPBoxKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
          Handles txtPrimACU.KeyPress, txtPanelIP.KeyPress

    Try
      ' Allow_IPDigits_Only receives Key. If Key is 0 after that call, the keystroke is marked
      ' handled so the text box never sees it. An exception also drops the key.
      Dim Key As Integer = AscW(e.KeyChar)

      Call Allow_IPDigits_Only(Key)

      If (Key = 0) Then
        e.Handled = True
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      e.Handled = True
    End Try
  End Sub

  Private Sub txtPanelPort_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
          Handles txtPanelPort.KeyPress

    Try
      Dim Key As Integer = AscW(e.KeyChar)

      ' Same pattern as the IP boxes, but using Allow_Digits_Only for the port field.
      Call Allow_Digits_Only(Key)

      If (Key = 0) Then
        e.Handled = True
      End If

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      e.Handled = True
    End Try
  End Sub

  ''' <summary>
  ''' Deselecting fires before the selected tab changes, so the outgoing tab's edits are saved while
  ''' m_CurrentTab still names it. Cancelling keeps the user on that tab. The handler is skipped
  ''' while m_IgnoreClicks is set, so tab changes made by SetupTabsForBox never trigger a save.
  ''' </summary>
  Private Sub MainTabs_Deselecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles MainTabs.Deselecting
    Try
      If (Not m_IgnoreClicks) Then
        If (Not HandleItemSwitched()) Then
          e.Cancel = True
        End If
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub MainTabs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainTabs.SelectedIndexChanged
    Try
      If (Not m_IgnoreClicks) Then
        ' Runs after the switch: SetCurrentTab picks up the new page, and that tab's fields are
        ' reset to defaults and reloaded. Unsaved edits the user chose to abandon are lost here.
        Call LoadData(False)
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub
#End Region

#Region "Private Methods"
  ''' <summary>
  ''' SaveData returns False without showing a message when required state is missing or a database
  ''' step fails. In those cases a generic message is shown here. Validation errors have already
  ''' been shown inside SaveData, so they are not repeated.
  ''' </summary>
  Private Function ApplyChanges() As Boolean
    Dim MsgShown As Boolean
    Dim ErrorText As String
    Dim Success As Boolean

    Try
      Success = Me.SaveData(MsgShown)

      If ((Not Success) And (Not MsgShown)) Then
        ErrorText = "The data for the current settings could not be saved."
        MsgBox(ErrorText, MsgBoxStyle.Exclamation, "Data Error")
      End If

      Return Success
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return Success
    End Try
  End Function

  ''' <summary>
  ''' True only for function values 1 and 2, the "ACU Primary" and "ACU Backup" entries of
  ''' cboCtrlFunction. For example, 3 ("LOC") returns False and the display-all option is hidden and
  ''' saved as False.
  ''' </summary>
  Private Function CtrlFunctionAllowsDisplayAll(ByVal CtrlFunction As Integer) As Boolean
    Try
      Dim Allows As Boolean

      If ((CtrlFunction = 1) Or (CtrlFunction = 2)) Then
        Allows = True
      Else
        Allows = False
      End If

      Return Allows
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' False for 0 and 1, True for every other value. So "ACU Backup" (2) and "LOC" (3) require a
  ''' primary ACU address, while "Undefined" and "ACU Primary" do not.
  ''' </summary>
  Private Function CtrlFunctionAllowsPrimACU(ByVal CtrlFunction As Integer) As Boolean
    Try
      Dim Allows As Boolean

      If ((CtrlFunction = 0) Or (CtrlFunction = 1)) Then
        Allows = False
      Else
        Allows = True
      End If

      Return Allows
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Rebuilds cboEvacAllMsg with a "None" entry of value 0 first and selected, then one entry per
  ''' audio file of the box. Returns False if the audio file query fails, leaving only "None".
  ''' </summary>
  Private Function FillAvailableAudioFiles() As Boolean
    Dim dbAudioFiles As List(Of dbAudioFile) = Nothing
    Dim Idx As Integer
    Dim PreState As Boolean

    Try
      Dim Success As Boolean = True
      PreState = m_IgnoreClicks
      m_IgnoreClicks = True

      cboEvacAllMsg.BeginUpdate()
      cboEvacAllMsg.Items.Clear()
      cboEvacAllMsg.Items.Add(New clsItemForList(0, "None"))
      cboEvacAllMsg.SelectedIndex = 0

      ' Audio files are queried only when a box is known and its device type has the LSSEvacAll
      ' flag. Otherwise the list stays at "None".
      If ((Len(m_MacNum) > 0) And (m_DevType >= 0)) Then
        If (DEVINFO(m_DevType).LSSEvacAll) Then
          If (Not dbAccess.AudioFiles_GetAllForBox(m_MacNum, dbAudioFiles)) Then
            Success = False
          ElseIf (dbAudioFiles.Count > 0) Then
            For Idx = 0 To (dbAudioFiles.Count - 1)
              ' The item value is the file's MessageID, which SaveData stores as EvacAllMsgID and
              ' LoadDataForCurrentTab matches against.
              cboEvacAllMsg.Items.Add(New clsItemForList(dbAudioFiles(Idx).MessageID,
                                                         dbAudioFiles(Idx).Description))
            Next
          End If
        End If
      End If

      Return Success
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    Finally
      cboEvacAllMsg.EndUpdate()
      m_IgnoreClicks = PreState
    End Try
  End Function

  ''' <summary>
  ''' Same pattern as FillAvailableAudioFiles, but the "None" entry carries an empty-string value
  ''' because group IDs are strings.
  ''' </summary>
  Private Function FillAvailableGroups() As Boolean
    Dim dbGroups As List(Of dbGroup) = Nothing
    Dim Idx As Integer
    Dim PreState As Boolean

    Try
      Dim Success As Boolean = True
      PreState = m_IgnoreClicks
      m_IgnoreClicks = True

      cboEvacAllGroup.BeginUpdate()
      cboEvacAllGroup.Items.Clear()
      cboEvacAllGroup.Items.Add(New clsItemForStrList("", "None"))
      cboEvacAllGroup.SelectedIndex = 0

      If ((Len(m_MacNum) > 0) And (m_DevType >= 0)) Then
        If (DEVINFO(m_DevType).LSSEvacAll) Then
          If (Not dbAccess.Groups_GetByBox(m_MacNum, dbGroups)) Then
            Success = False
          ElseIf (dbGroups.Count > 0) Then
            For Idx = 0 To (dbGroups.Count - 1)
              ' Without the scope feature, only groups with ScopeID 0 are offered. For example,
              ' groups with ScopeIDs 0, 4 and 0 give two entries when m_HasScope is False and
              ' three when it is True.
              If ((m_HasScope = True) Or ((m_HasScope = False) And (dbGroups(Idx).ScopeID = 0))) Then
                cboEvacAllGroup.Items.Add(New clsItemForStrList(dbGroups(Idx).GroupID, dbGroups(Idx).ToString))
              End If
            Next
          End If
        End If
      End If

      Return Success
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    Finally
      cboEvacAllGroup.EndUpdate()
      m_IgnoreClicks = PreState
    End Try
  End Function

  ''' <summary>
  ''' Returns True when the tab switch may proceed. That happens when the save succeeds, when
  ''' nothing needed saving, or when the user answers Yes after a failed save. Returns False when a
  ''' validation message was already shown or an exception occurs.
  ''' </summary>
  Private Function HandleItemSwitched() As Boolean
    Try
      'Prompt to save if neccessary.
      Dim IgnoreSwitch As Boolean = True

      If (Not m_IgnoreClicks) Then
        Dim MsgShown As Boolean

        If (Not SaveData(MsgShown)) Then
          If (MsgShown) Then      'Data invalid and error message already shown, cancel switch.
            IgnoreSwitch = False
          Else                    'Unable to save data, prompt to continue without changes.
            Dim MsgText As String = "The data for the current settings could not be saved.  Do you want to continue?"
            Dim Result As Integer = MsgBox(MsgText, MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Data Error")

            ' DefaultButton2 makes No the default answer, so pressing Enter keeps the user on the
            ' tab.
            IgnoreSwitch = IIf(Result = MsgBoxResult.Yes, True, False)
          End If
        End If
      End If

      Return IgnoreSwitch
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Must run before LoadData, which depends on m_TabKeys and m_TabCache existing.
  ''' </summary>
  Private Function InitializeTabKeys() As Boolean
    Try
      m_CurrentTab = ""
      m_TabCache = New Dictionary(Of String, TabPage)    'We reuse tabs so changes on tabs persist after all changes saved.
      m_TabKeys = New List(Of String)

      m_TabKeys.Add(TabPanel)
      m_TabKeys.Add(TabPaging)
      m_TabKeys.Add(TabCtrl)
      m_TabKeys.Add(TabSystem)

      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' With InitDevice True, the box record is re-read and the tabs, visibility and combo lists are
  ''' rebuilt. With False, only the current tab's values are reloaded. Every step runs even after an
  ''' earlier one fails, and the result is the AND of all steps.
  ''' </summary>
  Public Function LoadData(ByVal InitDevice As Boolean) As Boolean
    Dim dbBox As dbBox = Nothing

    Try
      Dim Success As Boolean = True

      m_IgnoreClicks = True
      If (InitDevice) Then
        ' Reset before the lookup so that a failed read leaves the form treating the box as
        ' unknown, which makes the setup routines remove every tab.
        m_DevType = -1
        m_HasScope = False

        If (Not dbAccess.Boxes_GetItem(dbBox, m_MacNum)) Then
          Success = False
        Else
          m_DevType = dbBox.DevType
          If (m_DevType < 0) Then
            Success = False
          Else
            m_HasScope = DEVINFO(m_DevType).ScopeDefs.HasFeature(dbBox.SoftwareMajor, dbBox.SoftwareMinor, dbBox.SoftwareBuild)
          End If
        End If

        ' Tabs are rebuilt before SetCurrentTab reads the selection. The combos are filled before
        ' LoadDataForCurrentTab tries to select stored values in them.
        If (Not SetupTabsForBox()) Then Success = False
        If (Not SetupControlsForBox()) Then Success = False

        If (Not FillAvailableAudioFiles()) Then Success = False
        If (Not FillAvailableGroups()) Then Success = False
      End If

      If (Not SetCurrentTab()) Then Success = False
      If (Not SetupForCurrentTab()) Then Success = False
      If (Not LoadDataForCurrentTab()) Then Success = False

      Return Success
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    Finally
      ' Runs even after an exception. The form always ends clean and responsive to user edits,
      ' because m_IgnoreClicks is forced to False here rather than restored to an earlier value.
      Call SetChangedState(False)
      m_IgnoreClicks = False
    End Try
  End Function

  ''' <summary>
  ''' Resets the current tab's controls to defaults, then overwrites them with the stored record for
  ''' the box. If no record is found, the controls keep their defaults and the result is False. Only
  ''' the controls on the current tab are changed.
  ''' </summary>
  Private Function LoadDataForCurrentTab() As Boolean
    Dim dbProperty As dbLSSProperty = Nothing

    Try
      Dim Success As Boolean = True

      If (Not LoadDefaultsForCurrentTab()) Then Success = False

      If (Not dbAccess.LssProperties_GetItem(m_MacNum, dbProperty)) Then
        Success = False
      Else
        Select Case m_CurrentTab
          Case TabPanel
            If (DEVINFO(m_DevType).LSSFirePanel) Then
              ' SelectComboByValue matches against item values. A stored value missing from the
              ' list gives False and leaves the default selection in place.
              If (Not SelectComboByValue(cboPanelInterface, dbProperty.PanelInterface)) Then Success = False
              If (Not SelectComboByValue(cboPanelProtocol, dbProperty.PanelProtocol)) Then Success = False
              txtPanelIP.Text = dbProperty.PanelIP
              txtPanelPort.Text = dbProperty.PanelPort
              txtPanelSerial.Text = dbProperty.PanelSerialFormat
              If (DEVINFO(m_DevType).LSSTrackSilence) Then chkTrackSilence.Checked = dbProperty.TrackPanelSilence
              If (DEVINFO(m_DevType).LSSPulseRelay) Then chkPulseRelay.Checked = dbProperty.PulseFACPSilenceRelay
            End If

          Case TabPaging
            If (DEVINFO(m_DevType).LSSEvacAll) Then
              If (Not SelectComboByValue(cboEvacAllMsg, dbProperty.EvacAllMsgID)) Then Success = False
              If (Not SelectStrComboByValue(cboEvacAllGroup, dbProperty.EvacAllAudioGrp)) Then Success = False
            End If

            If (DEVINFO(m_DevType).LSSDisableOnAC) Then chkDisableACFail.Checked = dbProperty.DisableManPageOnACFail
            If (DEVINFO(m_DevType).LSSStopOnPage) Then chkStopStreamOnPage.Checked = dbProperty.StopStreamOnPage

          Case TabCtrl
            If (DEVINFO(m_DevType).LSSCtrlFunction) Then
              If (Not SelectComboByValue(cboCtrlFunction, dbProperty.EndpointFunction)) Then Success = False
              ' Priority items are plain integers 0–99 rather than list items, so a different
              ' selection helper is used than for the other combos.
              If (Not SelectComboValue(cboPriority, dbProperty.CtrlPriority)) Then Success = False
              txtPrimACU.Text = dbProperty.PrimACU
              ' Display-all is loaded only for functions 1 and 2. For any other function the
              ' checkbox keeps its default of True, but it is hidden and SaveData stores False.
              If (CtrlFunctionAllowsDisplayAll(dbProperty.EndpointFunction)) Then
                chkDisplayAll.Checked = dbProperty.DisplayAllEvents
              End If
            End If

            If (DEVINFO(m_DevType).LSSCtrlTimeout) Then
              ' Setting NumericUpDown.Value outside Minimum..Maximum throws. An out-of-range
              ' stored timeout therefore keeps the default of 30 within the 1–90 range set in
              ' SetupControls.
              If ((dbProperty.CtrlRequestTimeout >= nudCtrlTimeout.Minimum) _
                      And (dbProperty.CtrlRequestTimeout <= nudCtrlTimeout.Maximum)) Then
                nudCtrlTimeout.Value = dbProperty.CtrlRequestTimeout
              End If
            End If

          Case TabSystem
            If (DEVINFO(m_DevType).LSSTamperSwitch) Then chkUseTamper.Checked = dbProperty.UseTamperSwitch
            If (DEVINFO(m_DevType).LSSKeyDisable) Then chkUseKeyDisable.Checked = dbProperty.UseKeyDisableSwitch

        End Select
      End If

      Return Success
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    Finally
      ' Runs whatever the outcome, so the visibility of the interface-dependent and
      ' function-dependent controls always matches the values just loaded.
      Call SetupForSelectedInterface()
      Call SetupForSelectedFunction()
    End Try
  End Function

  ''' <summary>
  ''' Default values for the current tab only. SaveData writes the same fallbacks (port 8080, serial
  ''' "9600,n,8,1", priority 30) when a field does not apply.
  ''' </summary>
  Private Function LoadDefaultsForCurrentTab() As Boolean
    Try

      Select Case m_CurrentTab
        Case TabPanel
          If (cboPanelInterface.Items.Count > 0) Then cboPanelInterface.SelectedIndex = 0
          If (cboPanelProtocol.Items.Count > 0) Then cboPanelProtocol.SelectedIndex = 0
          txtPanelIP.Text = ""
          txtPanelPort.Text = 8080
          txtPanelSerial.Text = "9600,n,8,1"
          chkTrackSilence.Checked = False
          chkPulseRelay.Checked = False

        Case TabPaging
          If (cboEvacAllMsg.Items.Count > 0) Then cboEvacAllMsg.SelectedIndex = 0
          If (cboEvacAllGroup.Items.Count > 0) Then cboEvacAllGroup.SelectedIndex = 0
          chkDisableACFail.Checked = False
          chkStopStreamOnPage.Checked = True

        Case TabCtrl
          If (cboCtrlFunction.Items.Count > 0) Then cboCtrlFunction.SelectedIndex = 0
          If (cboPriority.Items.Count > 0) Then
            ' Because items are the integers 0–99 in order, 30 normally selects index 30. If it is
            ' not found, the first item is used.
            If (Not SelectComboValue(cboPriority, 30)) Then cboPriority.SelectedIndex = 0
          End If
          txtPrimACU.Text = ""
          nudCtrlTimeout.Value = 30
          chkDisplayAll.Checked = True

        Case TabSystem
          chkUseTamper.Checked = False
          chkUseKeyDisable.Checked = False

      End Select

      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Removing a key that is empty or not shown counts as success. The page object stays in
  ''' m_TabCache, so ShowTabPage can put the same page back later.
  ''' </summary>
  Private Function RemoveTabPage(ByVal TabKey As String) As Boolean
    Try
      If ((Len(TabKey) > 0) AndAlso (MainTabs.TabPages.ContainsKey(TabKey))) Then
        Dim TabPage As TabPage = MainTabs.TabPages(TabKey)
        MainTabs.TabPages.Remove(TabPage)
      End If

      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Removes every shown page whose key comes after TabKey in m_TabKeys. An empty key gives
  ''' StartIndex -1 and removes all pages. A key not in m_TabKeys returns False and removes nothing.
  ''' </summary>
  Private Function RemoveTabsAfterKey(ByVal TabKey As String) As Boolean
    Try
      Dim Success As Boolean = True
      Dim StartIndex As Integer

      If (Len(TabKey) = 0) Then
        StartIndex = -1
      Else
        StartIndex = m_TabKeys.IndexOf(TabKey)
        If (StartIndex < 0) Then Success = False
      End If

      If (Success) Then
        Dim Idx As Integer

        ' Walks from the last key down to StartIndex, and the Idx > StartIndex test leaves
        ' TabKey's own page alone. For example, "paging" has index 1, so indexes 3 and 2 ("system"
        ' and "sysctrl") are removed.
        For Idx = (m_TabKeys.Count - 1) To StartIndex Step -1
          If (Idx > StartIndex) Then
            If (Not RemoveTabPage(m_TabKeys(Idx))) Then Success = False
          End If
        Next
      End If

      Return Success
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Returns True at once when nothing has changed. Otherwise it writes only the current tab's
  ''' fields into the stored record, or into a new record with defaults, so fields on other tabs
  ''' keep their stored values. MsgShown tells callers whether a validation message was already
  ''' displayed.
  ''' </summary>
  Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
    Dim dbProperty As dbLSSProperty = Nothing

    Dim TempVal As String
    Dim TempMatch As Match
    Dim ErrorText As String
    Dim SaveOK As Boolean
    Dim RegEx As Regex
    Dim InTransaction As Boolean

    Try
      SaveOK = True
      MsgShown = False
      ErrorText = ""

      If (m_InfoChanged) Then
        ' Missing tab, box or device type returns False with no message, leaving the generic
        ' message to the caller.
        If ((Len(m_CurrentTab) = 0) Or (Len(m_MacNum) = 0) Or (m_DevType < 0)) Then
          SaveOK = False
        Else
          Me.Cursor = Cursors.WaitCursor

          If (Not dbAccess.LssProperties_GetItem(m_MacNum, dbProperty)) Then
            ' With no stored record, a fresh one is started from InitDefaults using the device's
            ' LSSMainAccessory value, then tied to this box.
            dbProperty = New dbLSSProperty
            InitDefaults(dbProperty, DEVINFO(m_DevType).LSSMainAccessory)
            dbProperty.MacNum = m_MacNum
          End If

          Select Case m_CurrentTab
            Case TabPanel
              If (DEVINFO(m_DevType).LSSFirePanel) Then
                If (cboPanelInterface.SelectedItem Is Nothing) Then
                  dbProperty.PanelInterface = 0
                Else
                  dbProperty.PanelInterface = CType(cboPanelInterface.SelectedItem, clsItemForList).ItemVal
                End If

                ' For every interface other than 2, the protocol and serial format are reset to 0
                ' and "9600,n,8,1" whatever the hidden controls hold, so hidden fields are never
                ' saved.
                If (dbProperty.PanelInterface <> 2) Then       'Serial Port.
                  dbProperty.PanelProtocol = 0
                  dbProperty.PanelSerialFormat = "9600,n,8,1"
                Else
                  If (cboPanelProtocol.SelectedItem Is Nothing) Then
                    dbProperty.PanelProtocol = 0
                  Else
                    dbProperty.PanelProtocol = CType(cboPanelProtocol.SelectedItem, clsItemForList).ItemVal
                  End If

                  TempVal = Trim(txtPanelSerial.Text)     'Validate serial format must be "9600,n,8,1"   [Baud, parity(one char evp), databits(5+), stop bits (1, 1.5, 2)]
                  ' Accepts a baud rate with no leading zero, a parity letter from n, o, e, m or s
                  ' in any case, 5 to 8 data bits, and 1, 1.5 or 2 stop bits. For example,
                  ' "9600,N,8,1" passes and "0600,n,8,1" fails.
                  RegEx = New Regex("\A[1-9]{1}\d*\,[noems]{1}\,[5-8]{1}\,(1.5|1|2)\z", _
                                    RegexOptions.IgnoreCase)
                  TempMatch = RegEx.Match(TempVal)
                  If (TempMatch.Success) Then
                    dbProperty.PanelSerialFormat = TempVal
                    txtPanelSerial.Text = dbProperty.PanelSerialFormat
                  ElseIf (Len(ErrorText) = 0) Then
                    ErrorText = "A valid Serial Format is required - ( ex: 9600,n,8,1 )."
                  End If
                End If

                ' For every interface other than 3, the IP is cleared and the port is set to 8080,
                ' matching the defaults in LoadDefaultsForCurrentTab.
                If (dbProperty.PanelInterface <> 3) Then       'IP Based
                  dbProperty.PanelIP = ""
                  dbProperty.PanelPort = 8080
                Else
                  TempVal = Trim(txtPanelIP.Text)
                  If (ValidIPString(TempVal, False)) Then           'Fire panel IP uses normal ip validation; not subnet validation.
                    ' The address is normalised by FixIP and written back, so the box shows
                    ' exactly the value that was stored.
                    dbProperty.PanelIP = FixIP(TempVal)
                    txtPanelIP.Text = dbProperty.PanelIP
                  ElseIf (Len(ErrorText) = 0) Then
                    ErrorText = "A valid IP Address for the fire panel is required."
                  End If

                  TempVal = Trim(txtPanelPort.Text)
                  If (ValidPort(TempVal)) Then                'Fire panel port uses normal port validation, 1024 to 65535.
                    ' Val converts the text already accepted by ValidPort. Writing the number back
                    ' to the box shows its stored form.
                    dbProperty.PanelPort = Val(TempVal)
                    txtPanelPort.Text = dbProperty.PanelPort
                  ElseIf (Len(ErrorText) = 0) Then
                    ErrorText = "A valid port between " & CStr(PORT_MIN) & " and " & CStr(PORT_MAX) & " is required."
                  End If
                End If

                If (DEVINFO(m_DevType).LSSTrackSilence) Then
                  ' Interface 0 ("None") always stores False for both panel-silence options, even
                  ' if the hidden checkbox is ticked.
                  If (dbProperty.PanelInterface = 0) Then
                    dbProperty.TrackPanelSilence = False
                  Else
                    dbProperty.TrackPanelSilence = chkTrackSilence.Checked
                  End If
                End If

                If (DEVINFO(m_DevType).LSSPulseRelay) Then
                  If (dbProperty.PanelInterface = 0) Then
                    dbProperty.PulseFACPSilenceRelay = False
                  Else
                    dbProperty.PulseFACPSilenceRelay = chkPulseRelay.Checked
                  End If
                End If
              End If

            Case TabPaging
              If (DEVINFO(m_DevType).LSSEvacAll) Then
                If (cboEvacAllMsg.SelectedItem Is Nothing) Then
                  dbProperty.EvacAllMsgID = 0
                Else
                  ' The ItemVal of the selected item is stored. The "None" entry stores 0, and a
                  ' missing selection also falls back to 0.
                  dbProperty.EvacAllMsgID = CType(cboEvacAllMsg.SelectedItem, clsItemForList).ItemVal
                End If

                If (cboEvacAllGroup.SelectedItem Is Nothing) Then
                  dbProperty.EvacAllAudioGrp = ""
                Else
                  dbProperty.EvacAllAudioGrp = CType(cboEvacAllGroup.SelectedItem, clsItemForStrList).ItemVal
                End If
              End If

              If (DEVINFO(m_DevType).LSSDisableOnAC) Then dbProperty.DisableManPageOnACFail = chkDisableACFail.Checked
              If (DEVINFO(m_DevType).LSSStopOnPage) Then dbProperty.StopStreamOnPage = chkStopStreamOnPage.Checked

            Case TabCtrl
              If (DEVINFO(m_DevType).LSSCtrlTimeout) Then
                ' The control keeps the value within 1–90, so the Decimal always fits in an Int32.
                dbProperty.CtrlRequestTimeout = Convert.ToInt32(nudCtrlTimeout.Value)
              End If

              If (DEVINFO(m_DevType).LSSCtrlFunction) Then
                If (cboCtrlFunction.SelectedItem Is Nothing) Then
                  dbProperty.EndpointFunction = 0
                Else
                  dbProperty.EndpointFunction = CType(cboCtrlFunction.SelectedItem, clsItemForList).ItemVal
                End If

                If (cboPriority.SelectedItem Is Nothing) Then
                  dbProperty.CtrlPriority = 30
                Else
                  ' The items are the integers themselves, so the text form converts back to the
                  ' same number. For example, "30" becomes 30.
                  dbProperty.CtrlPriority = CInt(cboPriority.SelectedItem.ToString)
                End If

                ' Functions other than 0 and 1 need a valid primary ACU address. For 0 or 1 any
                ' typed address is dropped and "" is stored.
                If (CtrlFunctionAllowsPrimACU(dbProperty.EndpointFunction)) Then
                  TempVal = Trim(txtPrimACU.Text)       'Primary ACU IP uses normal ip validation; not subnet validation.
                  If (ValidIPString(TempVal, False)) Then
                    dbProperty.PrimACU = FixIP(TempVal)
                    txtPrimACU.Text = dbProperty.PrimACU
                  ElseIf (Len(ErrorText) = 0) Then
                    ErrorText = "A valid IP Address for the Primary ACU is required."
                  End If
                Else
                  dbProperty.PrimACU = ""
                End If

                If (CtrlFunctionAllowsDisplayAll(dbProperty.EndpointFunction)) Then
                  dbProperty.DisplayAllEvents = chkDisplayAll.Checked
                Else
                  dbProperty.DisplayAllEvents = False
                End If
              End If

            Case TabSystem
              If (DEVINFO(m_DevType).LSSTamperSwitch) Then dbProperty.UseTamperSwitch = chkUseTamper.Checked
              If (DEVINFO(m_DevType).LSSKeyDisable) Then dbProperty.UseKeyDisableSwitch = chkUseKeyDisable.Checked

          End Select

          ' A validation error means nothing is written. The changes made to dbProperty are
          ' discarded and the form stays dirty. The cursor is reset first so the message box does
          ' not appear under a wait cursor.
          If (Len(ErrorText) > 0) Then
            SaveOK = False
            MsgShown = True
            Me.Cursor = Cursors.Default
            MsgBox(ErrorText, MsgBoxStyle.Exclamation, "Invalid Data")
          Else
            If (SaveOK) Then
              If (Not dbAccess.Transaction_Begin()) Then
                SaveOK = False
              Else
                InTransaction = True

                ' AndAlso skips the second write once the first fails, and any failure rolls back
                ' both writes.
                If ((SaveOK = True) AndAlso (Not dbAccess.LssProperties_AddEdit(dbProperty))) Then SaveOK = False
                If ((SaveOK = True) AndAlso (Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum))) Then SaveOK = False

                If (Not SaveOK) Then
                  dbAccess.Transaction_Rollback()
                Else
                  dbAccess.Transaction_Commit()
                  ' InTransaction is what the Catch block passes to Transaction_Rollback. Clearing
                  ' it after the commit keeps that call from being told a transaction is still
                  ' open.
                  InTransaction = False
                  frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                  ' Clearing the changed state makes a second SaveData call a no-op until the user
                  ' edits again.
                  Call SetChangedState(False)
                End If
              End If
            End If
          End If
        End If
      End If

      Return SaveOK
    Catch ex As Exception
      dbAccess.Transaction_Rollback(InTransaction)
      Trace.WriteLine(ex.ToString)
      Return False
    Finally
      ' The wait cursor set before the database work is always cleared, including after an
      ' exception.
      Me.Cursor = Cursors.Default
    End Try
  End Function

  ''' <summary>
  ''' The only place the dirty state changes. The flag, the Apply and Cancel buttons and the main
  ''' form's pending-changes indicator always move together.
  ''' </summary>
  Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
    Try
      Call frmMaine.DefInstance.SetChangesPending(ChangedState)
      cmdApply.Enabled = ChangedState
      cmdCancel.Enabled = ChangedState
      m_InfoChanged = ChangedState

      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Reads the selected page's name into m_CurrentTab, or "" when there are no tabs. The Finally
  ''' block copies it into the shared m_LastTab even after an exception.
  ''' </summary>
  Private Function SetCurrentTab() As Boolean
    Try
      m_CurrentTab = ""

      If ((MainTabs.TabCount > 0) AndAlso (Not MainTabs.SelectedTab Is Nothing)) Then
        m_CurrentTab = MainTabs.SelectedTab.Name
      End If

      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    Finally
      m_LastTab = m_CurrentTab
    End Try
  End Function

  Private Function SetupControls() As Boolean
    Dim PreState As Boolean

    Try
      PreState = m_IgnoreClicks
      m_IgnoreClicks = True

      ' The tab pages hold no controls. The group boxes shown by SetupForCurrentTab provide the
      ' fields, and sending MainTabs to the back keeps them drawn above it.
      MainTabs.SendToBack()

      ' Fifteen characters is the length of the longest dotted IPv4 address.
      txtPanelIP.MaxLength = 15
      txtPrimACU.MaxLength = 15
      ' The port box accepts as many digits as PORT_MAX has.
      txtPanelPort.MaxLength = Len(CStr(PORT_MAX))
      txtPanelSerial.MaxLength = 30

      nudCtrlTimeout.Minimum = 1
      nudCtrlTimeout.Maximum = 90
      nudCtrlTimeout.Value = 30

      cboPanelInterface.Items.Clear()
      ' These item values are the numbers SaveData stores and the visibility rules test. 2 means
      ' serial and 3 means IP based.
      cboPanelInterface.Items.Add(New clsItemForList(0, "None"))
      cboPanelInterface.Items.Add(New clsItemForList(1, "Contacts"))
      cboPanelInterface.Items.Add(New clsItemForList(2, "Serial"))
      cboPanelInterface.Items.Add(New clsItemForList(3, "IP Based"))
      cboPanelInterface.SelectedIndex = 0

      cboPanelProtocol.Items.Clear()
      cboPanelProtocol.Items.Add(New clsItemForList(0, "None"))
      cboPanelProtocol.Items.Add(New clsItemForList(1, "Open Connect"))
      cboPanelProtocol.Items.Add(New clsItemForList(2, "Potter"))
      cboPanelProtocol.SelectedIndex = 0

      cboCtrlFunction.Items.Clear()
      cboCtrlFunction.Items.Add(New clsItemForList(0, "Undefined"))
      cboCtrlFunction.Items.Add(New clsItemForList(1, "ACU Primary"))
      cboCtrlFunction.Items.Add(New clsItemForList(2, "ACU Backup"))
      cboCtrlFunction.Items.Add(New clsItemForList(3, "LOC"))
      cboCtrlFunction.SelectedIndex = 0

      cboPriority.Items.Clear()
      Dim Idx As Integer
      ' Index equals value for priorities 0–99, which LoadDefaultsForCurrentTab relies on when
      ' selecting 30.
      For Idx = 0 To 99
        cboPriority.Items.Add(Idx)
      Next
      cboPriority.SelectedIndex = 0

      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    Finally
      m_IgnoreClicks = PreState
    End Try
  End Function

  ''' <summary>
  ''' Shows or hides whole feature groups according to the DEVINFO flags of the box. The silence and
  ''' relay checkboxes appear only when both the fire panel and their own flag apply.
  ''' SetupForSelectedInterface and SetupForSelectedFunction narrow the visibility further from the
  ''' current selections.
  ''' </summary>
  Private Function SetupControlsForBox() As Boolean
    Dim PreState As Boolean

    Try
      Dim Success As Boolean = True
      Dim ItemVisible As Boolean

      PreState = m_IgnoreClicks
      m_IgnoreClicks = True

      If (m_DevType < 0) Then
        Success = False
      Else
        'Fire Panel Tab
        ItemVisible = IIf(DEVINFO(m_DevType).LSSFirePanel, True, False)
        lblPanelInterface.Visible = ItemVisible
        cboPanelInterface.Visible = ItemVisible
        lblPanelProtocol.Visible = ItemVisible
        cboPanelProtocol.Visible = ItemVisible
        lblPanelSerial.Visible = ItemVisible
        txtPanelSerial.Visible = ItemVisible
        lblPanelIP.Visible = ItemVisible
        txtPanelIP.Visible = ItemVisible
        lblPanelPort.Visible = ItemVisible
        txtPanelPort.Visible = ItemVisible

        If (ItemVisible) Then
          ItemVisible = IIf(DEVINFO(m_DevType).LSSTrackSilence, True, False)
          chkTrackSilence.Visible = ItemVisible

          ItemVisible = IIf(DEVINFO(m_DevType).LSSPulseRelay, True, False)
          chkPulseRelay.Visible = ItemVisible
        Else
          chkTrackSilence.Visible = False
          chkPulseRelay.Visible = False
        End If

        'Paging Tab
        ItemVisible = IIf(DEVINFO(m_DevType).LSSEvacAll, True, False)
        lblEvacAllMsg.Visible = ItemVisible
        cboEvacAllMsg.Visible = ItemVisible
        lblEvacAllGroup.Visible = ItemVisible
        cboEvacAllGroup.Visible = ItemVisible

        ItemVisible = IIf(DEVINFO(m_DevType).LSSDisableOnAC, True, False)
        chkDisableACFail.Visible = ItemVisible

        ItemVisible = IIf(DEVINFO(m_DevType).LSSStopOnPage, True, False)
        chkStopStreamOnPage.Visible = ItemVisible

        'Control Tab
        ItemVisible = IIf(DEVINFO(m_DevType).LSSCtrlFunction, True, False)
        lblCtrlFunction.Visible = ItemVisible
        cboCtrlFunction.Visible = ItemVisible
        lblPriority.Visible = ItemVisible
        cboPriority.Visible = ItemVisible
        lblPrimACU.Visible = ItemVisible
        txtPrimACU.Visible = ItemVisible
        chkDisplayAll.Visible = ItemVisible

        ItemVisible = IIf(DEVINFO(m_DevType).LSSCtrlTimeout, True, False)
        lblCtrlTimeout.Visible = ItemVisible
        nudCtrlTimeout.Visible = ItemVisible

        'System Tab
        ItemVisible = IIf(DEVINFO(m_DevType).LSSTamperSwitch, True, False)
        chkUseTamper.Visible = ItemVisible

        ItemVisible = IIf(DEVINFO(m_DevType).LSSKeyDisable, True, False)
        chkUseKeyDisable.Visible = ItemVisible
      End If

      Return Success
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    Finally
      m_IgnoreClicks = PreState
    End Try
  End Function

  ''' <summary>
  ''' With no current tab, everything is hidden, including Apply and Cancel, so nothing can be
  ''' edited or saved. Otherwise only the group box belonging to the current tab is shown.
  ''' </summary>
  Private Function SetupForCurrentTab() As Boolean
    Try
      If (Len(m_CurrentTab) = 0) Then
        MainTabs.Visible = False

        cmdApply.Visible = False
        cmdCancel.Visible = False

        gbPanel.Visible = False
        gbPaging.Visible = False
        gbCtrl.Visible = False
        gbSystem.Visible = False
      Else
        MainTabs.Visible = True

        cmdApply.Visible = True
        cmdCancel.Visible = True

        gbPanel.Visible = IIf(m_CurrentTab = TabPanel, True, False)
        gbPaging.Visible = IIf(m_CurrentTab = TabPaging, True, False)
        gbCtrl.Visible = IIf(m_CurrentTab = TabCtrl, True, False)
        gbSystem.Visible = IIf(m_CurrentTab = TabSystem, True, False)
      End If

      Return True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Does nothing unless the device has LSSCtrlFunction. An empty selection is treated as function
  ''' 0, which hides both the primary-ACU field and the display-all option.
  ''' </summary>
  Private Function SetupForSelectedFunction() As Boolean
    Try
      Dim Success As Boolean = True
      Dim CtrlFunction As Integer

      If (m_DevType < 0) Then
        Success = False
      ElseIf (DEVINFO(m_DevType).LSSCtrlFunction) Then
        If (cboCtrlFunction.SelectedItem Is Nothing) Then      'Undefined
          CtrlFunction = 0
        Else
          CtrlFunction = CType(cboCtrlFunction.SelectedItem, clsItemForList).ItemVal
        End If

        If (CtrlFunctionAllowsPrimACU(CtrlFunction)) Then
          lblPrimACU.Visible = True
          txtPrimACU.Visible = True
        Else
          lblPrimACU.Visible = False
          txtPrimACU.Visible = False
        End If

        chkDisplayAll.Visible = CtrlFunctionAllowsDisplayAll(CtrlFunction)
      End If

      Return Success
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Interface 2 shows the protocol and serial fields, and interface 3 shows the IP and port
  ''' fields. The silence checkboxes appear for any interface other than 0 when their flags are set.
  ''' For example, 1 ("Contacts") hides both field sets but can show the checkboxes.
  ''' </summary>
  Private Function SetupForSelectedInterface() As Boolean
    Try
      Dim Success As Boolean = True
      Dim PanelInterface As Integer
      Dim ItemsVisible As Boolean

      If (m_DevType < 0) Then
        Success = False
      ElseIf (DEVINFO(m_DevType).LSSFirePanel) Then
        If (cboPanelInterface.SelectedItem Is Nothing) Then      'None
          PanelInterface = 0
        Else
          PanelInterface = CType(cboPanelInterface.SelectedItem, clsItemForList).ItemVal
        End If

        ItemsVisible = IIf(PanelInterface = 2, True, False)
        lblPanelProtocol.Visible = ItemsVisible
        cboPanelProtocol.Visible = ItemsVisible
        lblPanelSerial.Visible = ItemsVisible
        txtPanelSerial.Visible = ItemsVisible

        ItemsVisible = IIf(PanelInterface = 3, True, False)
        lblPanelIP.Visible = ItemsVisible
        txtPanelIP.Visible = ItemsVisible
        lblPanelPort.Visible = ItemsVisible
        txtPanelPort.Visible = ItemsVisible

        If (DEVINFO(m_DevType).LSSTrackSilence) Then
          chkTrackSilence.Visible = IIf(PanelInterface <> 0, True, False)
        Else
          chkTrackSilence.Visible = False
        End If

        If (DEVINFO(m_DevType).LSSPulseRelay) Then
          chkPulseRelay.Visible = IIf(PanelInterface <> 0, True, False)
        Else
          chkPulseRelay.Visible = False
        End If
      End If

      Return Success
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' A tab is kept if any of its feature flags is set for the device and removed otherwise. With no
  ''' valid device type, every tab is removed. The selection afterwards is the previously selected
  ''' tab if it survived, otherwise m_LastTab if present, otherwise the first page.
  ''' </summary>
  Private Function SetupTabsForBox() As Boolean
    Dim Valid As Boolean
    Dim PreState As Boolean
    Dim Idx As Integer
    Dim SelectedTabKey As String = ""
    Dim CurrentTabKey As String = ""
    Dim ActiveTabKey As String

    Try
      Dim Success As Boolean = True
      PreState = m_IgnoreClicks
      m_IgnoreClicks = True

      ' Captured before any page is added or removed, because those changes can move the
      ' selection.
      If ((MainTabs.TabCount > 0) AndAlso (Not MainTabs.SelectedTab Is Nothing)) Then
        CurrentTabKey = MainTabs.SelectedTab.Name
      End If

      For Idx = 0 To (m_TabKeys.Count - 1)
        Valid = False
        ActiveTabKey = m_TabKeys(Idx)

        If (m_DevType >= 0) Then
          Select Case ActiveTabKey
            Case TabPanel
              If (DEVINFO(m_DevType).LSSFirePanel) Then Valid = True
            Case TabPaging
              If (DEVINFO(m_DevType).LSSEvacAll) Then
                Valid = True
              ElseIf (DEVINFO(m_DevType).LSSDisableOnAC) Then
                Valid = True
              ElseIf (DEVINFO(m_DevType).LSSStopOnPage) Then
                Valid = True
              End If
            Case TabCtrl
              If (DEVINFO(m_DevType).LSSCtrlFunction) Then
                Valid = True
              ElseIf (DEVINFO(m_DevType).LSSCtrlTimeout) Then
                Valid = True
              End If
            Case TabSystem
              If (DEVINFO(m_DevType).LSSTamperSwitch) Then
                Valid = True
              ElseIf (DEVINFO(m_DevType).LSSKeyDisable) Then
                Valid = True
              End If
          End Select
        End If

        If (Valid) Then
          ' Keys are visited in m_TabKeys order. A later page removed by ShowTabPage is therefore
          ' added back on a later pass, which keeps the tab order fixed.
          If (Not ShowTabPage(ActiveTabKey)) Then Success = False
        Else
          If (Not RemoveTabPage(ActiveTabKey)) Then Success = False
        End If
      Next

      If (MainTabs.TabCount > 0) Then
        SelectedTabKey = ""
        If ((Len(SelectedTabKey) = 0) AndAlso (Len(CurrentTabKey) > 0)) Then
          If (MainTabs.TabPages.ContainsKey(CurrentTabKey)) Then SelectedTabKey = CurrentTabKey
        End If

        If ((Len(SelectedTabKey) = 0) AndAlso (Len(m_LastTab) > 0)) Then
          If (MainTabs.TabPages.ContainsKey(m_LastTab)) Then SelectedTabKey = m_LastTab
        End If

        ' Falls back to the first remaining page when neither remembered key is present.
        If (Len(SelectedTabKey) = 0) Then SelectedTabKey = MainTabs.TabPages(0).Name

        MainTabs.SelectedTab = MainTabs.TabPages(SelectedTabKey)
      End If

      Return Success
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    Finally
      m_IgnoreClicks = PreState
    End Try
  End Function

  ''' <summary>
  ''' Appending a page would place it last, so the pages that belong after it are removed first.
  ''' SetupTabsForBox then re-adds them. For example, with "firepanel" and "sysctrl" shown, showing
  ''' "paging" removes "sysctrl" and appends "paging", and the next pass re-adds "sysctrl".
  ''' </summary>
  Private Function ShowTabPage(ByVal TabKey As String) As Boolean
    Try
      Dim Success As Boolean = True

      If ((Len(TabKey) > 0) AndAlso (Not MainTabs.TabPages.ContainsKey(TabKey))) Then
        If (Not RemoveTabsAfterKey(TabKey)) Then Success = False 'Remove any tabs that should default after the current tab.

        Dim TabPage As TabPage
        Dim TabText As String

        If (m_TabCache.ContainsKey(TabKey)) Then
          TabPage = m_TabCache(TabKey)
        Else
          TabPage = New TabPage
          TabPage.Name = TabKey

          Select Case TabKey
            Case TabPanel
              TabText = "Fire Panel"
            Case TabPaging
              TabText = "Paging"
            Case TabCtrl
              TabText = "Control"
            Case TabSystem
              TabText = "System"
            Case Else
              ' An unknown key uses the key itself as the tab caption.
              TabText = TabKey
          End Select
          TabPage.Text = TabText

          ' Cached on first creation, so later removals and re-adds reuse this same page object.
          Call m_TabCache.Add(TabKey, TabPage)
        End If

        MainTabs.TabPages.Add(TabPage)
      End If

      Return Success
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      Return False
    End Try
  End Function
#End Region

End Class
