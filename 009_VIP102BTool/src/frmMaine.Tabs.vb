' Builds and reorders the main window's tabs, restores the window's size and splitter position
' from the registry, keeps device-tree node captions in step with edited names, opens the device
' verification dialog, and runs the device search. Tab pages are created once and kept in
' m_TabCache. ShowTabPage then trims every tab that follows the requested key in m_TabKeys and
' appends the page, so the visible tabs follow the m_TabKeys order. SizeFromRegistry reads the
' scale saved by SaveCurrentAutoScaleDimensions and writes it back again, so a stored splitter
' distance survives only between runs at the same scale. HandleSearchEvent runs one query per
' search category and sends the filtered hits to MainSearchControl, which AddSearchCategories has
' already given its categories.
Option Explicit On

Imports System.Text
Imports System.Windows.Media.Imaging
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipSearch

Partial Friend Class frmMaine
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when the page is shown and the trailing tabs were trimmed. It returns False
    ''' when that trim fails or an exception occurs, though after a failed trim the page is still
    ''' added.
    ''' </summary>
    Private Function ShowTabPage(ByVal DevType As Integer, ByVal TabKey As String, _
                                 ByVal ImageIndex As Integer) As Boolean
        ' this is only to be called from the ShowTabPages routine!
        Dim pg As TabPage
        Dim strCapt As String
        Dim blnOK As Boolean = True
        Dim blnFixed As Boolean = False 'Not needed for VIP102BTool - carryover from BSC Tool

        'This routine is used to create or display parent tab pages representing a certain DEVICE TYPE.
        Try

            ' An empty key does nothing and returns True.
            If TabKey.Length > 0 Then
                ' Picks the caption for the key. Keys not listed fall through to Case Else and use
                ' the key itself as the caption.
                Select Case TabKey
                    Case TabSummary : strCapt = "Summary"
                    Case TabHwOptions : strCapt = "Options"
                    Case TabProperties : strCapt = "Properties"
                    Case TabNetwork : strCapt = "Network"
                    Case TabInformaCast : strCapt = "InformaCast"
                    Case TabTime : strCapt = "Time"
                    Case TabSystemProps : strCapt = "System"
                    Case TabSerialCards : strCapt = "Cards"
                    Case TabTalkback : strCapt = "Talkback"
                    Case TabChannels : strCapt = "Channels"
                    Case TabInputs
                        ' The Inputs, Hybrid Inputs and Relays captions depend on the device type,
                        ' so the same cached page can need a different caption for a different
                        ' device.
                        If DEVINFO(DevType).InputStyle = VoipDeviceInfo.DeviceEnums.InputStyles.HybridCPU Then
                            strCapt = "Switch Inputs"
                        Else
                            strCapt = "Inputs"
                        End If
                    Case TabHybridInputs
                        If DEVINFO(DevType).InputStyle = VoipDeviceInfo.DeviceEnums.InputStyles.HybridCPU Then
                            strCapt = "CPU Inputs"
                        Else
                            strCapt = "Inputs"
                        End If
                    Case TabRelays
                        If DEVINFO(DevType).RelayStyle = VoipDeviceInfo.DeviceEnums.RelayStyles.HybridCPU Then
                            strCapt = "CPU Relays"
                        Else
                            strCapt = "Relays"
                        End If
                    Case TabVirtRelays : strCapt = "Virtual Relays"
                    Case TabAuxInputs : strCapt = "Aux Inputs"
                    Case TabFlashers : strCapt = "Flashers"
                    Case TabSchedule : strCapt = "Schedule"
                    Case TabLedCtrl : strCapt = "LED Control"
                    Case TabSign : strCapt = "Sign"
                    Case TabVideo : strCapt = "Video"
                    Case TabSerialProps : strCapt = "Serial"
                    Case TabStrobe : strCapt = "Strobe"
                    Case TabThreatLevels : strCapt = "Threat Level"
                    Case TabSynApps : strCapt = "Revolution"
                    Case TabPolycom : strCapt = "Polycom"
                    Case TabCistera : strCapt = "Cistera"
                    Case TabGroups : strCapt = "Group Membership"
                    Case TabSIP : strCapt = "SIP"
                    Case TabNortel : strCapt = "Nortel"
                    Case TabRouter : strCapt = "Routing"
                    Case TabSupervision : strCapt = "Supervision"
                    ' An unlisted key, for example "Extra", gets the caption "Extra".
                    Case Else : strCapt = TabKey
                End Select


                ' A page that is already visible is reused in place, so tabs after it are not
                ' trimmed.
                If MainTabControl.TabPages.ContainsKey(TabKey) Then
                    pg = MainTabControl.TabPages.Item(TabKey)

                Else
                    ' Tabs that follow this key in m_TabKeys are removed first, so the Add below
                    ' puts the page after the tabs with earlier keys.
                    If RemoveTabsAfterKey(TabKey) = False Then blnOK = False

                    ' A page that was hidden before comes back from the cache with its controls
                    ' intact instead of being rebuilt.
                    If m_TabCache.ContainsKey(TabKey) Then
                        'Retrieve from the cache
                        pg = m_TabCache.Item(TabKey)

                    Else
                        'To the cache with it!
                        'Parent tab page tracking breaks if we make this a less-resizing (FixedTabPage)

                        If blnFixed = True Then
                            pg = New FixedTabPage
                        Else
                            pg = New TabPage
                        End If

                        ' The Name holds the key, because TabPages.ContainsKey and TabPages.Item
                        ' look pages up by Name.
                        pg.Name = TabKey
                        pg.Text = strCapt
                        pg.AutoScroll = False

                        ' Each key gets at most one page object for the life of the form, because
                        ' later calls find it in the cache.
                        m_TabCache.Add(TabKey, pg)
                    End If

                    ' TabPages.Add appends at the end, which is why the trailing tabs were removed
                    ' above.
                    MainTabControl.TabPages.Add(pg)
                End If

                ' A cached page keeps the caption it was first made with, so this reapplies the
                ' caption chosen above. For example, "Inputs" becomes "Switch Inputs" for a
                ' HybridCPU input style.
                If StrComp(pg.Text, strCapt) <> 0 Then pg.Text = strCapt
                ' The image index is set on every call, whether the page was new, cached or
                ' already visible.
                pg.ImageIndex = ImageIndex
            End If
            Return blnOK
        Catch ex As Exception
            ' Any exception is traced and reported as False.
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A key that is empty or not currently shown is treated as success, so callers can remove
    ''' pages without checking whether they are visible.
    ''' </summary>
    Private Function RemoveTabPage(ByVal TabKey As String) As Boolean
        Try
            If ((Len(TabKey) > 0) AndAlso (MainTabControl.TabPages.ContainsKey(TabKey))) Then
                Dim Page As TabPage = MainTabControl.TabPages(TabKey)
                ' Mono's TabControl reads its old selected index while the selected page goes
                ' (index out of range), so the first page is selected before.
                If MainTabControl.SelectedTab Is Page Then MainTabControl.SelectedIndex = 0
                MainTabControl.TabPages.Remove(Page)
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes the pages of every key after TabKey in m_TabKeys, so that a page added next stands
    ''' in key order. An empty key removes every page; an unknown key removes none.
    ''' </summary>
    Private Function RemoveTabsAfterKey(ByVal TabKey As String) As Boolean
        Try
            Dim Success As Boolean = True
            Dim StartIndex As Integer

            ' An empty key sets StartIndex to -1, so the loop below removes the pages at every
            ' index from Count-1 down to 0.
            If (Len(TabKey) = 0) Then
                StartIndex = -1
            Else
                StartIndex = m_TabKeys.IndexOf(TabKey)
                ' A key missing from m_TabKeys leaves Success False, which skips the loop and
                ' returns False.
                If (StartIndex < 0) Then Success = False
            End If

            If (Success) Then
                Dim Idx As Integer

                ' The loop walks backwards and skips StartIndex itself. For example, with keys A,
                ' B, C, D and key B, StartIndex is 1, so D and then C are removed and B stays. A
                ' failed removal marks the result False but the loop continues.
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
    ''' Stores the scale the window is laid out for; a stored splitter distance is only reused at
    ''' the same scale (SizeFromRegistry).
    ''' </summary>
    Private Function SaveCurrentAutoScaleDimensions() As Boolean
        Try
            ' The width and height are saved as strings, and SizeFromRegistry reads them back with
            ' CSng for an exact comparison.
            SaveStringToReg(REG_KEY_MAIN_SCALE_WIDTH, CStr(CurrentAutoScaleDimensions.Width))
            SaveStringToReg(REG_KEY_MAIN_SCALE_HEIGHT, CStr(CurrentAutoScaleDimensions.Height))
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False when InitializeForm fails or a registry value cannot be converted. An
    ''' exception stops the method before the splitter is set or saved.
    ''' </summary>
    Private Function SizeFromRegistry() As Boolean
        'Some values used to magnify the width of the device tree (treeHW)
        'as it is being converted from TreeView to TreeViewEX
        Dim CurrentWidth As Integer
        Dim tempVal As Integer
        Dim scale As String
        Dim dw As Single = 0, dh As Single = 0

        Try

            SizeFromRegistry = True

            ' A new tracker is created on each call and receives the saved or default bounds
            ' before it is bound to the form.
            m_FormTracker = New clsFormTracker

            ' With no saved value, the width defaults to 60% of the primary screen's working area.
            ' For example, a 1920-pixel-wide area gives 1152.
            m_FormTracker.Width = CInt(GetStringFromReg(REG_KEY_MAIN_WIDTH, CStr(Screen.PrimaryScreen.WorkingArea.Width * 0.6)))
            ' Saved or default sizes smaller than the form's MinimumSize are raised to it.
            m_FormTracker.Width = Math.Max(m_FormTracker.Width, Me.MinimumSize.Width)

            m_FormTracker.Height = CInt(GetStringFromReg(REG_KEY_MAIN_HEIGHT, CStr(Screen.PrimaryScreen.WorkingArea.Height * 0.8)))
            m_FormTracker.Height = Math.Max(m_FormTracker.Height, Me.MinimumSize.Height)

            ' The default position centres the window. For example, (1920 - 1152) \ 2 gives a left
            ' edge of 384.
            m_FormTracker.Left = CInt(GetStringFromReg(REG_KEY_MAIN_LEFT, CStr((CInt(Screen.PrimaryScreen.WorkingArea.Width - m_FormTracker.Width) \ 2))))
            m_FormTracker.Top = CInt(GetStringFromReg(REG_KEY_MAIN_TOP, CStr((CInt(Screen.PrimaryScreen.WorkingArea.Height - m_FormTracker.Height) \ 2))))

            ' With no saved state, the window opens maximized.
            m_FormTracker.WindowState = CType(CInt(GetStringFromReg(REG_KEY_MAIN_STATE, CStr(CInt(Windows.Forms.FormWindowState.Maximized)))), Windows.Forms.FormWindowState)

            If m_FormTracker.InitializeForm(Me) = False Then SizeFromRegistry = False

            ' A missing or blank scale value leaves dw or dh at 0, and that 0 is what gets
            ' compared with the current dimensions below.
            scale = GetStringFromReg(REG_KEY_MAIN_SCALE_WIDTH, String.Empty)
            If Not String.IsNullOrWhiteSpace(scale) Then dw = CSng(scale)

            scale = GetStringFromReg(REG_KEY_MAIN_SCALE_HEIGHT, String.Empty)
            If Not String.IsNullOrWhiteSpace(scale) Then dh = CSng(scale)

            ' The default splitter distance is DEF_SPLIT_DISTANCE scaled for the current display.
            tempVal = m_Scaler.ScaleWidthByCurrent(DEF_SPLIT_DISTANCE)

            ' The stored distance is reused only when both saved scale values equal the current
            ' ones, because a distance measured at another scale would place the splitter wrongly.
            If dw = CurrentAutoScaleDimensions.Width And dh = CurrentAutoScaleDimensions.Height Then
                scale = GetStringFromReg(REG_KEY_MAIN_SPLIT_DIST, String.Empty)
                If Not String.IsNullOrWhiteSpace(scale) Then
                    CurrentWidth = CInt(scale)
                    ' A stored distance is used only if it is above 0 and less than the form's
                    ' current width. Otherwise the scaled default is kept.
                    If CurrentWidth > 0 And CurrentWidth < Me.Width Then
                        tempVal = CurrentWidth
                    End If
                End If
            End If

            ' Whichever distance was chosen is applied here, either the scaled default or the
            ' accepted stored value.
            SCMain.SplitterDistance = tempVal

            ' The current scale and the distance just applied are saved, so the next run compares
            ' against this run's values.
            SaveCurrentAutoScaleDimensions()
            SaveStringToReg(REG_KEY_MAIN_SPLIT_DIST, CStr(tempVal))

        Catch ex As Exception
            SizeFromRegistry = False
            Trace.WriteLine(ex.ToString())
        End Try
    End Function

    ''' <summary>
    ''' Finds the tree node for the MAC and sets its caption to the description, or to the MAC
    ''' itself when the description is empty. Returns True when the node exists, whether or not its
    ''' text changed, and False when no node is found or an error occurs.
    ''' </summary>
    Public Function UpdateBoxDesc(ByVal MacNum As String, ByVal BoxDesc As String) As Boolean
        Dim strDesc As String
        Dim retVal As Boolean = False
        Dim parNode As TreeNode = Nothing
        Dim strKey As String

        Try
            strKey = BuildBoxKey(MacNum)
            parNode = m_TreeNodes.GetNode(strKey)

            If parNode IsNot Nothing Then
                'If there is nothing in "BoxDesc", then default to the MAC address
                ' after this section, "strDesc" will contain the valid value to be used
                If BoxDesc = "" Then
                    strDesc = MacNum
                Else
                    strDesc = BoxDesc
                End If
                ' An unchanged caption returns True without touching the node or the tree's Sorted
                ' flag.
                If StrComp(strDesc, parNode.Text) = 0 Then
                    retVal = True
                Else
                    'Set flag to allow repositioning when add hw node with new text
                    treeHW.Sorted = False
                    parNode.Text = strDesc
                    retVal = True
                End If
            End If
            Return retVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return retVal
        End Try

    End Function

    ''' <summary>
    ''' Like UpdateBoxDesc but for subnet nodes. The caption is taken from NameString as it is, with
    ''' no fallback for an empty name. A Nothing record or a missing node returns False.
    ''' </summary>
    Public Function UpdateSubnetDesc(ByVal Rec As dbSubnet) As Boolean
        Dim retVal As Boolean
        Dim strDesc As String
        Dim parNode As TreeNode = Nothing
        Dim strKey As String

        Try
            retVal = False

            If Rec IsNot Nothing Then
                strKey = BuildSubnetKey(Rec.SubnetID)
                parNode = m_TreeNodes.GetNode(strKey)
                If parNode IsNot Nothing Then
                    strDesc = Rec.NameString
                    If StrComp(strDesc, parNode.Text) = 0 Then
                        retVal = True
                    Else
                        treeHW.Sorted = False
                        parNode.Text = strDesc
                        retVal = True
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            'retVal is False at this point
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Shows frmVerify when AlwaysShow is set, or when the query finds at least one box needing
    ''' verification. Returns False only when the user cancels the dialog. If an exception occurs,
    ''' it returns whatever retVal held at that point.
    ''' </summary>
    Public Function VerifyDevices(ByVal VerifyType As VerifyTypes, ByVal ItemMacs As HashSet(Of String), _
                                  ByVal AlwaysShow As Boolean, ByVal ShowReplace As Boolean) As Boolean
        Dim retVal As Boolean = True
        Dim frmTemp As frmVerify
        Dim boxList As Dictionary(Of String, dbBoxBasic) = Nothing
        Dim blnShow As Boolean
        Dim savedCursor As Cursor = Cursors.Default

        Try
            blnShow = AlwaysShow
            savedCursor = Me.Cursor
            ' The wait cursor covers the database query. The previous cursor is restored in
            ' Finally whatever path is taken.
            Me.Cursor = Cursors.WaitCursor

            'If your type is changing firmware you should really be working with a single device.
            'Nicknames and IP addresses can be VERY MISLEADING, as well as inacurate, hence the 
            'single-device (exclusively) restriction.
            If dbAccess.Boxes_GetForVerification(VerifyType, ItemMacs, (VerifyType = VerifyTypes.FirmwareSelected), PASS_TRACK.HideBadPasswd, boxList) Then
                ' The query's bad-password filter is taken from PASS_TRACK.HideBadPasswd, and its
                ' third argument is True only for FirmwareSelected.
                If boxList IsNot Nothing AndAlso boxList.Count > 0 Then
                    blnShow = True
                End If
            End If

            ' When AlwaysShow forces the dialog and the query found nothing, BoxRecs receives the
            ' boxList as the query left it, which may be Nothing or empty.
            If blnShow Then
                frmTemp = New frmVerify
                frmTemp.ShowReplace = ShowReplace 'Helps on VerifyType = ImportSettings vs. Default of 'False'.

                frmTemp.VerifyType = VerifyType
                frmTemp.BoxRecs = boxList
                frmTemp.ShowDialog()
                ' Canceled is read before Dispose, while the closed form still holds the user's
                ' choice.
                If frmTemp.Canceled Then retVal = False
                frmTemp.Dispose()
            End If

            Return retVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return retVal
        Finally
            Me.Cursor = savedCursor
        End Try

    End Function

    ''' <summary>
    ''' Passes ShowReplace as False.
    ''' </summary>
    Public Function VerifyDevices(ByVal VerifyType As VerifyTypes, ByVal ItemMacs As HashSet(Of String), ByVal AlwaysShow As Boolean) As Boolean
        'This routine displays the frmVerify form in a modal state.
        'This routine exists to access frmVerify prior to doing
        'something that requires some settings may be missing.

        Dim retVal As Boolean = True

        Try
            retVal = VerifyDevices(VerifyType, ItemMacs, AlwaysShow, False)
            Return retVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return retVal
        End Try
    End Function

    ''' <summary>
    ''' Leaves both AlwaysShow and ShowReplace False, so the dialog opens only when the query
    ''' returns boxes.
    ''' </summary>
    Public Function VerifyDevices(ByVal VerifyType As VerifyTypes, ByVal ItemMacs As HashSet(Of String)) As Boolean
        Dim retVal As Boolean = True
        Try
            retVal = VerifyDevices(VerifyType, ItemMacs, False, False)
            Return retVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return retVal
        End Try
    End Function

    ''' <summary>
    ''' Passes Nothing for ItemMacs and leaves it to Boxes_GetForVerification to decide what that
    ''' selects.
    ''' </summary>
    Public Function VerifyDevices(ByVal VerifyType As VerifyTypes) As Boolean
        Dim retVal As Boolean = True
        Try
            retVal = VerifyDevices(VerifyType, Nothing, False, False)
            Return retVal
        Catch ex As Exception
            Return retVal
        End Try
    End Function

    ''' <summary>
    ''' After a resize the search control is redrawn, unless m_IgnoreClicks is set. Any exception is
    ''' ignored.
    ''' </summary>
    Private Sub frmMaine_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        Try
            If Not m_IgnoreClicks AndAlso ehSearch IsNot Nothing Then
                ehSearch.Refresh()
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region "Search Events"

    ''' <summary>
    ''' Gives the search control seven categories, each an enum value paired with its display label.
    ''' Returns the result of SetCategories, or False if building the list throws.
    ''' </summary>
    Private Function AddSearchCategories() As Boolean
        Dim retVal As Boolean = False

        Try
            Dim cats As New List(Of SearchCategory)
            cats.Add(New SearchCategory(DeviceEnums.SearchCategories.BoxName, "Device Name"))
            cats.Add(New SearchCategory(DeviceEnums.SearchCategories.MacNum, "MAC Address"))
            cats.Add(New SearchCategory(DeviceEnums.SearchCategories.IPAddr, "IP Address"))
            cats.Add(New SearchCategory(DeviceEnums.SearchCategories.DialCode, "Dial Code"))
            cats.Add(New SearchCategory(DeviceEnums.SearchCategories.SIPPhoneNum, "SIP Phone Number"))
            cats.Add(New SearchCategory(DeviceEnums.SearchCategories.HostName, "Host Name"))
            cats.Add(New SearchCategory(DeviceEnums.SearchCategories.ChannelDesc, "Channel Description"))


            ' CategoryID in each search result is the integer value of one of these enum values,
            ' which ties every result to a category registered here.
            retVal = MainSearchControl.SetCategories(cats)


        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Maps each index in m_NodeImages to a WPF BitmapImage, so the ImageIndex from GetDeviceImage
    ''' picks the same picture in search results as in the device tree.
    ''' </summary>
    Private Function GetSearchResultImages() As Dictionary(Of Integer, BitmapImage)
        Dim dict As Dictionary(Of Integer, BitmapImage) = Nothing
        Dim btImg As BitmapImage = Nothing
        Dim ix As Integer

        Try
            dict = New Dictionary(Of Integer, BitmapImage)

            ' With no image list or no images, an empty dictionary is returned instead of Nothing.
            If m_NodeImages IsNot Nothing AndAlso m_NodeImages.Images.Count > 0 Then
                For ix = 0 To m_NodeImages.Images.Count - 1
                    ' CType throws if an image is not a Bitmap, and that exception makes the whole
                    ' method return Nothing. A conversion that only returns Nothing just skips its
                    ' index, leaving a gap in the keys.
                    btImg = ConvertToBitmapImage(CType(m_NodeImages.Images(ix), Bitmap))
                    If btImg IsNot Nothing Then
                        dict.Add(ix, btImg)
                    End If
                Next
            End If

            ' Returns Nothing, not an empty dictionary, when an exception occurs.
            Return dict

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Runs the search once for each value of the SearchCategories enum and adds every accepted hit
    ''' to MainSearchControl. Enum values with no Case below leave retBox False and add nothing.
    ''' </summary>
    Private Sub HandleSearchEvent(ByVal sender As Object, ByVal e As SearchArgs)
        Dim Inc As Integer
        Dim CatsArray As Array
        Dim SearchRecs As List(Of dbSearchItem) = Nothing
        Dim retBox As Boolean
        Dim TranslateIndex As Boolean
        Dim OnlyIsSet As Boolean
        Dim IndexDescPrefix As String
        Dim MacOK As Boolean
        Dim IncludeIt As Boolean
        Dim SearchString As String
        Dim blnSIPCaller As Boolean
        Dim sb As StringBuilder
        Dim sr As dbSearchItem
        Dim ri As SearchResult
        Dim Category As SearchCategories
        Dim DevTypeDict As Dictionary(Of Integer, dbDevType) = Nothing
        Dim strDevDesc As String

        Try
            Me.Cursor = Cursors.WaitCursor
            MainSearchControl.SetBusy()
            MainSearchControl.ClearResults()

            ' GetValues returns the enum's values in ascending numeric order, which sets the order
            ' in which categories are queried and results are added.
            CatsArray = System.Enum.GetValues(GetType(SearchCategories))
            sb = New StringBuilder(500)

            ' The device type table is loaded once per search so each result can show its type
            ' description. If it stays Nothing, an empty description is used.
            dbAccess.DevTypes_GetAll(DevTypeDict)

            If CatsArray.Length > 0 Then
                For Inc = 0 To CatsArray.Length - 1
                    'zero-out some values before each iteration
                    SearchRecs = Nothing
                    ' Flags are reset on every pass, so one category's settings never carry over
                    ' to the next.
                    retBox = False
                    OnlyIsSet = False
                    TranslateIndex = False
                    blnSIPCaller = False
                    MacOK = True
                    IndexDescPrefix = ""

                    'Get the current search category and cast into enum type
                    Category = CType(CatsArray(Inc), SearchCategories)

                    ' The search text is trimmed again on every pass, because the MAC case
                    ' rewrites SearchString and that must not affect later categories.
                    SearchString = Trim(e.SearchString)

                    'determine category to decide which query to call
                    Select Case Category
                        Case SearchCategories.BoxName
                            retBox = dbAccess.Boxes_SearchByCategory(SearchString, Category, SearchRecs)

                        Case SearchCategories.MacNum

                            ' Input longer than MAC_LENGTH is rejected outright. Otherwise, input
                            ' with non-MAC characters gets one chance to be normalised by
                            ' FixMacForTool and is rejected if it still fails.
                            If SearchString.Length > MAC_LENGTH Then
                                MacOK = False
                            Else
                                If Not AllMacChars(SearchString) Then
                                    SearchString = FixMacForTool(SearchString)
                                    If Not AllMacChars(SearchString) Then MacOK = False
                                End If
                            End If

                            If MacOK Then
                                ' Only MAC input that passed the checks above reaches
                                ' AdjustMacForSearch and the query.
                                SearchString = AdjustMacForSearch(SearchString)
                                retBox = dbAccess.Boxes_SearchByCategory(SearchString, Category, SearchRecs)
                            End If

                        Case SearchCategories.IPAddr

                            ' IP searches run only for strings no longer than 15 characters that pass
                            ' AllIPDigits.
                            If SearchString.Length <= 15 Then
                                If AllIPDigits(SearchString) Then
                                    retBox = dbAccess.Boxes_SearchByCategory(SearchString, Category, SearchRecs)
                                End If
                            End If

                        Case SearchCategories.HostName
                            'Boxes only
                            retBox = dbAccess.Boxes_SearchByCategory(SearchString, Category, SearchRecs)
                        Case SearchCategories.DialCode
                            OnlyIsSet = True
                            TranslateIndex = True
                            IndexDescPrefix = "Channel "
                            'Channels only - use for digits in Dial-Code
                            If SearchString.Length <= 11 And AllDigits(SearchString) Then
                                ' A dial code query runs only when the text is at most 11
                                ' characters and passes AllDigits. Other text skips this category.
                                retBox = dbAccess.Channels_SearchByCategory(SearchString, Category, SearchRecs)
                            End If

                        Case SearchCategories.ChannelDesc
                            OnlyIsSet = True
                            TranslateIndex = True
                            IndexDescPrefix = "Channel "
                            'Channels only - in the form of [Channel [space] Desc]
                            retBox = dbAccess.Channels_SearchByCategory(SearchString, Category, SearchRecs)

                        ' SIP identity hits show their identity number as index + 1 and do not use
                        ' port translation. The SIP_TRUNK_CHANNEL index is labelled "SIP Trunk"
                        ' instead.
                        Case SearchCategories.SIPPhoneNum
                            OnlyIsSet = True
                            TranslateIndex = False
                            blnSIPCaller = True
                            IndexDescPrefix = "Identity "
                            'SIP channels only
                            retBox = dbAccess.SIPChannels_SearchByCategory(SearchString, Category, True, SearchRecs)
                    End Select


                    'if search came back with results from this Category, add them to the object
                    If retBox Then
                        For Each sr In SearchRecs
                            IncludeIt = True

                            ' Records with ScanState StateIgnored are always dropped. StateBadPasswd
                            ' is dropped only while PASS_TRACK.HideBadPasswd is set.
                            If sr.ScanState = ScanStates.StateIgnored Then
                                IncludeIt = False
                            ElseIf sr.ScanState = ScanStates.StateBadPasswd Then
                                If PASS_TRACK.HideBadPasswd Then IncludeIt = False
                            End If

                            If IncludeIt Then
                                ri = New SearchResult
                                ' The result key is the device MAC, so hits from different
                                ' categories on the same device share a key.
                                ri.ItemKey = sr.MacNum
                                ri.MatchValue = sr.MatchValue
                                ri.CategoryID = CType(Category, Integer)
                                ri.ImageIndex = GetDeviceImage(sr.DevType, sr.OneWayFlag)
                                ' Results from categories other than BoxName carry the device name
                                ' as their description.
                                If Category <> SearchCategories.BoxName Then
                                    ri.Description = sr.BoxName
                                End If

                                If OnlyIsSet Then
                                    ri.IndexValue = sr.IndexValue
                                    ' No index label is set for a negative IndexValue. Otherwise,
                                    ' apart from the SIP trunk, a label is set only when the
                                    ' device has more than one index, so single-channel devices
                                    ' show none.
                                    If sr.IndexValue >= 0 Then
                                        If IndexDescPrefix.Length > 0 Then
                                            If blnSIPCaller And sr.IndexValue = SIP_TRUNK_CHANNEL Then
                                                'This achieves the goal of allowing the Trunk to be represented
                                                '(even when hidden) for Transfer-to-Identity selections via SIP and Forwarding.
                                                ri.IndexDesc = "SIP Trunk"
                                            Else
                                                If sr.IndexCount > 1 Then
                                                    If TranslateIndex Then
                                                        ri.IndexDesc = IndexDescPrefix & DEVINFO.GetPortIndexString(sr.DevType, sr.IndexValue, -1)
                                                    Else
                                                        ' For example, a SIP record with IndexValue 2 and
                                                        ' IndexCount 4 gets "Identity 3". A channel record
                                                        ' gets its label from DEVINFO.GetPortIndexString
                                                        ' instead.
                                                        ri.IndexDesc = IndexDescPrefix & CStr(sr.IndexValue + 1)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                ' The single builder is cleared and reused for each result's
                                ' details text.
                                sb.Clear()
                                sb.Append("Device Name : ")
                                sb.Append(sr.BoxName)
                                sb.Append(vbCrLf)
                                sb.Append("MAC Address : ")
                                sb.Append(sr.MacNum)
                                sb.Append(vbCrLf)
                                sb.Append("IP Address : ")
                                sb.Append(sr.IPAddr)
                                'Use the device type's own description value when building the type text.
                                Dim strTypeDesc As String
                                strDevDesc = ""
                                strTypeDesc = ""
                                ' A device type missing from the table leaves strDevDesc empty,
                                ' and BuildDevTypeDesc still receives the type number and one-way
                                ' flag.
                                If DevTypeDict IsNot Nothing AndAlso DevTypeDict.ContainsKey(sr.DevType) Then strDevDesc = DevTypeDict(sr.DevType).Description

                                strTypeDesc = DEVINFO.BuildDevTypeDesc(strDevDesc, sr.DevType, sr.OneWayFlag)
                                ' The Type line is added only when BuildDevTypeDesc returns
                                ' non-empty text, so the details can end at the IP Address line.
                                If strTypeDesc.Length > 0 Then
                                    sb.Append(vbCrLf)
                                    sb.Append("Type : ")
                                    sb.Append(strTypeDesc)
                                End If

                                ri.DetailsText = sb.ToString
                                MainSearchControl.AddResultItem(ri)
                            End If
                        Next
                    End If
                Next
            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' ShowResults runs even after an exception, so the control leaves its busy state with
            ' whatever results were added so far. The cursor is set to Default, not restored to a
            ' saved value.
            MainSearchControl.ShowResults()
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#End Region

End Class
