Friend Class frmLssResource

    'This from is a container for the tab page's user control
    ' All changes to data must be saved/cancelled through this form
    ' Leaving tabs is not allowed if changes are pending

    Private Class LastResValues
        Public Property LastMac As String = ""
        ''' <summary>
        ''' Defaults match NO_ACCESSORY and NO_RESOURCE.
        ''' </summary>
        Public Property LastAccessory As Integer = -1 'Selected Accessory
        Public Property LastResource As Integer = 0
    End Class

    Private Const NO_ACCESSORY As Integer = -1   'Value of m_CurrAccessory if no accessory selected
    Private Const NO_RESOURCE As Integer = 0     'Value of m_CurrResource  if no resource selected
    Protected m_MacNum As String                    'Mac address of the currently displayed Device
    Protected m_CurrAccessory As Integer            'Selected Accessory (or devices MODULE value)
    Protected m_CurrResource As Integer             'Selected Resource (or devices PORT value)
    Protected m_InfoChanged As Boolean              'Flag used to track if a user-control has been changed
    Protected m_IgnoreClicks As Boolean             'Flag used during initialization to ignore controls events
    Protected m_ResourceType As VoipDeviceInfo.LSSDevice.LSSDeviceInfo.LSSResourceTypes = Nothing
    ''' <summary>
    ''' Shared by every instance and keyed by resource type, so each resource screen restores its
    ''' own last device, accessory and tab for the rest of the run.
    ''' </summary>
    Private Shared m_LastValues As Dictionary(Of Integer, frmLssResource.LastResValues) 'Saved once per application run, tracks last resource values per type


    Private Function GetLastValues() As LastResValues
        Dim Val As LastResValues = Nothing
        Try
            ' Nothing when this resource type has no saved selection yet; callers then fall back
            ' to the first item.
            If (Not m_LastValues Is Nothing) AndAlso m_LastValues.ContainsKey(m_ResourceType) Then
                Val = m_LastValues.Item(m_ResourceType)
            End If
            Return Val
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Nothing
        End Try
    End Function
    Private Function SetLastValues(ByVal LastMac As String, ByVal LastAccessory As Integer, ByVal LastResource As Integer) As Boolean
        Try
            If (m_LastValues Is Nothing) Then
                m_LastValues = New Dictionary(Of Integer, LastResValues)
            End If
            Dim Val As New LastResValues
            Val.LastMac = LastMac
            Val.LastAccessory = LastAccessory
            Val.LastResource = LastResource
            If (m_LastValues.ContainsKey(m_ResourceType)) Then
                m_LastValues.Item(m_ResourceType) = Val
            Else
                m_LastValues.Add(m_ResourceType, Val)
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Sub frmLssResource_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            txtDesc.MaxLength = 30
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '=================================================================
    ' Properties
    '=================================================================
    Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

#Region " GUI event handlers "
    '=================================================================
    'Handles clicking the Apply button
    '=================================================================
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            ApplyChanges()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '=================================================================
    'Handles clicking the Cancel button
    '=================================================================
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Reloading the current item discards the edits, and LoadData clears the changed
            ' state.
            LoadData(False, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '=================================================================
    'Handles changing the selected Accessory
    '=================================================================
    Private Sub cboModule_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboModule.SelectedIndexChanged
        Dim NewAccessory As Integer
        Dim Switched As Boolean
        Try
            If m_IgnoreClicks Then Exit Sub
            If (cboModule.SelectedIndex >= 0) Then
                NewAccessory = CType(cboModule.SelectedItem, clsItemForList).ItemVal
            Else
                NewAccessory = NO_ACCESSORY
            End If
            ' Reselecting the current accessory does nothing, so no save or prompt happens.
            If (NewAccessory = m_CurrAccessory) Then Exit Sub

            Switched = True
            If (Not HandleItemSwitched()) Then
                'Changed items, but current data was not saved/dismissed
                'Cancel the switch
                Try
                    ' Reverting the combo with events ignored keeps this handler from re-entering
                    ' and prompting again.
                    m_IgnoreClicks = True
                    ' If the old accessory cannot be reselected, Switched stays True and the newly
                    ' picked accessory is loaded anyway.
                    If (modUtility.SelectComboByValue(cboModule, m_CurrAccessory)) Then
                        Switched = False
                    End If

                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                Finally
                    m_IgnoreClicks = False
                End Try
            End If

            If (Switched) Then
                'Initialize for the selected item
                LoadData(False, True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' =================================================================
    ' Handles changing the selected resource
    ' =================================================================
    Private Sub TabControl1_Deselecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TabControl1.Deselecting
        Try
            If m_IgnoreClicks Then Exit Sub
            ' Deselecting fires before SelectedIndexChanged, so cancelling here keeps the old tab
            ' and no reload happens.
            If Not HandleItemSwitched() Then
                'Changed items, but current data was not saved/dismissed
                'Cancel the switch
                e.Cancel = True

            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    'Handles changing the selected resource
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Try
            If m_IgnoreClicks Then Exit Sub
            ' Only the resource changed: the tab set is kept and just the current resource and its
            ' data are reloaded.
            LoadData(False, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' =================================================================
    ' Handles the description textbox
    ' =================================================================
    Private Sub txtDesc_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDesc.KeyPress
        Try
            ' A zero after the filter means the character is rejected and swallowed.
            Dim KeyAscii As Int32 = AscW(e.KeyChar)
            modUtility.Allow_ToolString_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' On any error the key is discarded rather than inserted unchecked.
            e.Handled = True
        End Try
    End Sub
    Private Sub txtDesc_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDesc.TextChanged
        Try
            ' Text set during loading runs with events ignored, so only user edits mark the screen
            ' as changed.
            If m_IgnoreClicks Then Exit Sub
            SetChangedState(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Data handlers - meant to be virtual "
    '=================================================================
    'Save changes
    '=================================================================
    Private Function ApplyChanges() As Boolean
        Dim Val As Boolean
        Dim MsgShown As Boolean
        Dim Msg As String
        Dim RetVal As Boolean
        Try
            RetVal = SaveData(MsgShown)
            ' The generic message is shown only when SaveData failed without informing the user
            ' itself.
            If (Not RetVal And Not MsgShown) Then
                Msg = "The data for the current item could not be saved."
                MsgBox(Msg, CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), "Data Error")
            End If

            Val = RetVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' Returns what SaveData returned, which is False if it threw.
            Val = RetVal
        End Try
        Return Val
    End Function

    ' =================================================================
    ' Load data to device lists, like module, etc
    ' =================================================================
    Protected Overridable Function FillDeviceLists() As Boolean
        ' Overridable hook; the base has no device lists to fill.
        Try
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ' =================================================================
    ' Fill the combo with module, port, etc
    ' =================================================================
    Private Function FillModuleList() As Boolean

        Dim AccNum As Integer
        Dim TypeVal As Integer
        Dim Res As Dictionary(Of Integer, Integer) = Nothing
        Dim AccList As List(Of VoipDataAccess.DataItemsLSS.dbAccessory) = Nothing
        Dim Val As Boolean
        Dim ItemPos As Integer
        Dim LastValues As LastResValues

        Try
            Val = True
            ItemPos = 0

            cboModule.BeginUpdate()
            cboModule.Items.Clear()

            LastValues = GetLastValues()

            'Find all accessories used - we have to check every resource num in case they are non-sequential
            If Not dbAccess.Accessories_GetAll(m_MacNum, AccList) Then
                Val = False
            ElseIf AccList IsNot Nothing AndAlso AccList.Count > 0 Then

                'Find out how many resources of the current type are needed by each accessory
                'Note that all accessories will have at least one resource, even if blank
                If Not dbAccess.AccessoryResources_GetNeededNums(m_MacNum, m_ResourceType, Res) Then
                    Val = False
                Else
                    For Each Acc As VoipDataAccess.DataItemsLSS.dbAccessory In AccList
                        AccNum = Acc.AccessoryNum
                        TypeVal = Acc.AccessoryType
                        Dim Label As String = Acc.TypeLabel
                        Dim NeedRes As Integer
                        ' Accessories missing from Res or needing no resources of this type are
                        ' left out of the list.
                        If Res.ContainsKey(AccNum) Then
                            ' The count becomes the item's tag and later the number of tabs.
                            NeedRes = Res.Item(AccNum)
                            If NeedRes > 0 Then
                                ' Accessory 0 shows the bare type label; others get the number
                                ' appended, e.g. label plus " 2".
                                If AccNum <> 0 Then
                                    Label = Label & " " & AccNum
                                End If
                                cboModule.Items.Add(New clsItemForList(AccNum, Label, NeedRes))
                                ' The previous accessory is restored only when the same device is
                                ' shown again; otherwise the first item is selected.
                                If (Not LastValues Is Nothing) AndAlso ((m_MacNum = LastValues.LastMac) And AccNum = LastValues.LastAccessory) Then
                                    'Found the accy we previously selected
                                    ItemPos = cboModule.Items.Count - 1
                                End If
                            End If
                        End If
                    Next Acc
                End If
            End If

            cboModule.EndUpdate()
            If cboModule.Items.Count > 0 Then
                ' Setting the index here is ignored by the handler because LoadData has events
                ' suppressed.
                cboModule.SelectedIndex = ItemPos
            End If

            Return Val

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Ensures the combo redraws even if an exception is thrown while filling.
            cboModule.EndUpdate()
        End Try

    End Function

    ' =================================================================
    ' Handles whether or not to still allow switching to another tab or accessory
    ' =================================================================
    Private Function HandleItemSwitched() As Boolean
        Dim Val As Boolean
        Dim CancelItemSwitch As Boolean
        Try
            'Return True here to continute the item switch, even though current info is bad
            'Return False here to stay on the existing item (no change to item)
            Val = True

            ' Leaving an item first tries to save it. MsgShown from SaveData is used here as
            ' "already told the user, stay put".
            If Not m_IgnoreClicks AndAlso Not SaveData(CancelItemSwitch) Then
                If CancelItemSwitch Then
                    'Msgbox already shown in SaveData, prob confirm password failure
                    Val = False
                Else
                    Dim Msg As String
                    Msg = "The data for the current item could not be saved.  Do you want to continue?"
                    Dim Result As Int32
                    ' The default button is No, so pressing Enter keeps the user on the unsaved
                    ' item.
                    Result = CInt(MsgBox(Msg, _
                                    (MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2), "Data Error"))
                    Val = CBool(IIf(Result = MsgBoxResult.Yes, True, False))
                End If
            End If

            Return Val
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' An exception blocks the switch.
            Return False
        End Try
    End Function

    ' =================================================================
    ' Load the required data for the current accessory
    ' =================================================================
    Public Function LoadData(ByVal InitDevice As Boolean, ByVal InitModule As Boolean) As Boolean

        Dim Val As Boolean
        Dim SaveIgnoreClicks As Boolean

        Try
            Val = True
            ' The previous flag is restored rather than cleared, so a caller that was already
            ' ignoring events stays ignored.
            SaveIgnoreClicks = m_IgnoreClicks
            ' Events are suppressed for the whole load because filling the combo and selecting a
            ' tab raise the same handlers that would otherwise save, prompt or reload again.
            m_IgnoreClicks = True

            'Load the list for the current station
            If InitDevice Then
                If Not FillModuleList() Then
                    Val = False
                End If
            End If

            'Init the device's lat/join info (trunks, hubs, etc)
            If InitDevice Then
                If Not FillDeviceLists() Then
                    Val = False
                End If
            End If

            'Init the device's resource list (SK1, SK2 or SK3, page buttons, etc)
            'This resets the tab order each time the Module is switched
            If InitDevice Or InitModule Then
                ' Order matters: the tabs must exist before SetCurrentResource reads the selected
                ' tab, and the current accessory and resource must be set before LoadResourceData
                ' uses them.
                If Not SetupForActiveModule() Then
                    Val = False
                End If
            End If

            'Init the device's selected resource
            If (Not SetCurrentResource()) Then
                Val = False
            End If

            'Load the data for the current item
            If Not LoadResourceData() Then
                Val = False
            End If

            Return Val

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Loaded data is unchanged by definition; this also re-enables the parent form and
            ' disables Apply/Cancel, even when loading failed.
            SetChangedState(False)
            m_IgnoreClicks = SaveIgnoreClicks
        End Try

    End Function

    ' =================================================================
    ' Load the required data for the current resource
    ' =================================================================
    Protected Overridable Function LoadResourceData() As Boolean
        ' Overridable hook; the base has no resource data to load.
        Try
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ' =================================================================
    ' Save form data for the current store
    ' =================================================================
    Public Overridable Function SaveData(ByRef MsgShown As Boolean) As Boolean

        Dim Val As Boolean

        Try
            ' Base version saves nothing. Overrides return False on failure and set MsgShown True
            ' if they already showed a message, which also blocks item switching.
            Val = True
            MsgShown = False

            Return Val

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region

#Region "Misc Program Stuff"
    '==============================================================================================================
    ' Enables or disabled this screens panel, plus the parent form
    '==============================================================================================================
    Protected Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
        Try

            'Set parent form buttons based on change state
            'If changed, disable all buttons (make user commit or cancel changes)
            ' If not changed, make sure all other non-form items are enabled
            frmMaine.DefInstance.SetChangesPending(ChangedState)

            'Set this forms change state
            cmdApply.Enabled = ChangedState
            cmdCancel.Enabled = ChangedState

            ' Mirrors the enabled state of Apply and Cancel.
            m_InfoChanged = ChangedState
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function SetCurrentResource() As Boolean
        Try
            ' Reset first, so an empty combo or an exception leaves both at their "none" values.
            m_CurrAccessory = NO_ACCESSORY
            m_CurrResource = NO_RESOURCE
            If cboModule.SelectedIndex >= 0 Then
                m_CurrAccessory = CType(cboModule.SelectedItem, clsItemForList).ItemVal
                If TabControl1.TabCount > 0 Then
                    ' Tab index is 0-based and resource numbers are 1-based.
                    If TabControl1.SelectedTab IsNot Nothing Then
                        'Index is 0 based, resource num is not.  First tab index will be 0, but has res num of 1 UI label (index+1)
                        m_CurrResource = TabControl1.SelectedIndex + 1
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Runs in Finally, so every LoadData overwrites the remembered selection for this
            ' resource type, even on failure or with nothing selected, when NO_ACCESSORY and
            ' NO_RESOURCE are stored.
            SetLastValues(m_MacNum, m_CurrAccessory, m_CurrResource)
        End Try
    End Function

    Private Function SetResourceCount(ByVal NeedCount As Integer) As Boolean
        Dim CurrCount As Integer
        Dim Val As Boolean
        Dim i As Integer
        Dim NeedPages As Boolean
        Dim PageText As String
        Dim Page As TabPage

        Try
            'Need Count is number of items needed, -1 when none, 0 based - Index of last item
            'Currcount is count, not 0 based - Last Item is same as Count
            If NeedCount < 0 Then NeedCount = 0
            CurrCount = TabControl1.TabCount

            If NeedCount > CurrCount Then
                'Need more tabs
                For i = CurrCount + 1 To NeedCount
                    ' New tabs are labelled with their 1-based number. Example: 2 tabs, 4 needed,
                    ' adds "3" and "4".
                    TabControl1.TabPages.Add(CStr(i))
                Next i
            ElseIf NeedCount < CurrCount Then
                'Need less tabs - Custom code!  
                '* You cant remove pages from a control that are not currently visible !!!
                'So we have to remove the page over and over until the selected page is the next page to remove
                For i = CurrCount To NeedCount + 1 Step -1
                    ' Pages are removed from the end (1-based i, so index i - 1). Example: 5 tabs,
                    ' 2 needed, removes indexes 4, 3, 2, leaving "1" and "2".
                    Page = TabControl1.TabPages(i - 1)
                    TabControl1.TabPages.Remove(Page)
                    Page.Dispose()
                    Page = Nothing
                Next i
            End If

            If (Not TabControl1.TabCount = CurrCount) Then
                'If we added/changed tab count, then relabel the tabs
                For i = 1 To TabControl1.TabCount      '1 based index, as this is also display number
                    PageText = TabControl1.TabPages(i - 1).Text
                    ' StrComp is nonzero when the texts differ, so only mislabelled tabs are
                    ' renamed.
                    If StrComp(PageText, CStr(i)) Then
                        TabControl1.TabPages(i - 1).Text = CStr(i)
                    End If
                Next
            End If

            NeedPages = CBool(IIf(TabControl1.TabCount > 0, True, False))

            ' With no tabs the editing area and buttons are hidden, as there is nothing to edit.
            TabControl1.Visible = NeedPages
            gbMain.Visible = NeedPages
            cmdApply.Visible = NeedPages
            cmdCancel.Visible = NeedPages

            'Return True if the proper number of tabs loaded
            If TabControl1.TabCount = NeedCount Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function SetupForActiveModule() As Boolean

        'Init the device's resource list (SK1, SK2 or SK3, page buttons, etc)
        Dim SelModule As Integer
        Dim Val As Boolean
        Dim NeedCount As Integer
        Dim ResNum As Integer
        Dim LastValues As LastResValues
        Dim CurrItem As clsItemForList
        Dim SelectedIndex As Integer

        Try
            Val = True
            ' Zero doubles as the first tab index, so without a remembered resource the first tab
            ' is selected.
            SelectedIndex = NO_RESOURCE

            If (cboModule.SelectedIndex < 0) Then
                'No accessory, no resources - clear resource tabs
                If Not SetResourceCount(NO_RESOURCE) Then Val = False
            Else
                CurrItem = CType(cboModule.SelectedItem, clsItemForList)
                SelModule = CurrItem.ItemVal
                NeedCount = CurrItem.ItemTag

                If Not SetResourceCount(NeedCount) Then
                    Val = False
                Else
                    LastValues = GetLastValues()
                    ' Restored only for the same device and accessory.
                    If (Not LastValues Is Nothing) AndAlso TabControl1.TabCount > 0 AndAlso ((m_MacNum = LastValues.LastMac) And (SelModule = LastValues.LastAccessory)) Then
                        'Found the selected resource we knew we last used with this accessory on this screen
                        ResNum = LastValues.LastResource
                        ' Only a resource still within 1..TabCount is restored. Example: last
                        ' resource 3 gives tab index 2. If the accessory now has fewer tabs, the
                        ' first tab is used.
                        If (ResNum >= 1) And (ResNum <= TabControl1.TabCount) Then
                            SelectedIndex = ResNum - 1
                        End If
                    End If
                End If
            End If

            If TabControl1.TabCount > 0 Then
                'If the selected page is known, then show it now, even if the tab is off-screen visible on the tab bar
                ' Otherwise, just use the default selected page
                If (SelectedIndex >= 0) And (SelectedIndex < TabControl1.TabCount) Then
                    ' Called from LoadData with events ignored, so this selection does not trigger
                    ' a save or reload.
                    TabControl1.SelectedIndex = SelectedIndex
                End If
            End If

            Return Val

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ' =================================================================
    ' Returns true if we are displaying the TabControl with a tab page
    ' Only used to disable controls if this is false.
    ' =================================================================
    Protected Function ValidResourceVisible() As Boolean
        Try
            Dim Val As Boolean
            Val = False
            ' True only when both an accessory and a 1-based resource are selected.
            If m_CurrAccessory > NO_ACCESSORY AndAlso _
                m_CurrResource > NO_RESOURCE Then
                Val = True
            End If

            Return Val
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region


End Class
