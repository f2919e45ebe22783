Option Strict On
Option Explicit On
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Partial Friend Class frmInputs
	Inherits System.Windows.Forms.Form

#Region "Local Methods"
    '****************************************************************
    'Region: Local Methods
    '****************************************************************
    Private Function SetDeviceVariables(ByVal BoxRec As dbBox) As Boolean
        ' Returns False when the feature lookup, the properties lookup or anything else fails. The
        ' fields are still filled as far as the code got, so callers can carry on with defaults.
        Dim bValid As Boolean
        Dim tProperty As dbProperties = Nothing

        Try

            bValid = True

            'InputConfigForm does the same thing, so please sync the three app forms when changes are made

            m_UserDefined = False    'Reset default condition each time
            ' These flags are reset on every call because the form can be set up again for another
            ' box. Flags set only inside the 848 branch below would otherwise keep values from the
            ' previous device.
            m_HasBootDelay = False
            m_HasVPH = False
            m_HasIgnoreBoot = False
            m_HasValidityDelay = False
            m_HasSIPActiveTime = False
            m_HasSIPFwdRequest = False
            m_CountdownItem = Nothing    'Countdown milliSec entry

            m_DevType = BoxRec.DevType
            m_VersObj = BoxRec.GetVersion()

            m_NumInputs = BoxRec.Inputs
            m_NumChannels = BoxRec.Channels
            m_InputConfig = BoxRec.InputConfig

            '13776 - We must check the version objects, not the box itself

            'get features
            If Not (dbAccess.Features_GetDeviceSet(m_FeatSet, m_MacNum, Nothing, False)) Then
                ' A failed feature lookup does not stop setup. The HasFeature checks below still
                ' run against whatever m_FeatSet holds.
                bValid = False
            End If

            m_Use848Values = DEVINFO(m_DevType).Use848Values

            m_HasSerialCards = DEVINFO(m_DevType).HasSerialCards
            m_Ext848Values = DEVINFO(m_DevType).Ext848Values.HasFeature(m_VersObj) 'Determine 848 extended values
            m_HasScope = DEVINFO(m_DevType).ScopeDefs.HasFeature(m_VersObj)
            m_HasSIPSettings = DEVINFO(m_DevType).SIPSettings.HasFeature(m_VersObj)
            m_ConfigStyle = DEVINFO(m_DevType).GetInputConfigStyle(m_FeatSet, m_VersObj)

            m_HasIgnoreBoot = DEVINFO(m_DevType).Inputs_IgnoreBoot.HasFeature(m_FeatSet, m_VersObj)
            m_HasSIPFwdRequest = DEVINFO(m_DevType).Inputs_SIPFwdRequest.HasFeature(m_FeatSet, m_VersObj)
            m_HasValidityDelay = DEVINFO(m_DevType).Inputs_ValidityDelay.HasFeature(m_FeatSet, m_VersObj)

            If (m_Use848Values) Then
                m_HasBootDelay = DEVINFO(m_DevType).Inputs_BootDelay.HasFeature(m_FeatSet, m_VersObj)
                m_HasSIPActiveTime = DEVINFO(m_DevType).SIPControl.HasFeature(m_VersObj)
                m_HasVPH = DEVINFO(m_DevType).AllowVPH(m_FeatSet, m_VersObj)
            End If

            '12763 - Determine supervision
            m_SuperSettings = False
            m_SuperStyle = SuperviseStyles.None
            ' Base supervision is offered only on devices that have neither serial cards nor 848
            ' values. On all others m_SuperStyle stays None and m_SuperSettings stays False.
            If (Not m_HasSerialCards And Not m_Use848Values) Then
                If (DEVINFO(m_DevType).HasInputChannelSupervision(m_FeatSet, m_VersObj)) Then
                    m_SuperStyle = SuperviseStyles.Base
                    m_SuperSettings = DEVINFO(m_DevType).InputSuper_Main.HasFeature(m_FeatSet, m_VersObj)
                End If
            End If

            '9287
            If ((StyleUsesConfig(m_ConfigStyle) = True) _
                        AndAlso (m_InputConfig = 254)) Then
                m_UserDefined = True
            End If
            If (m_ConfigStyle <> DeviceEnums.InputConfigStyles.SingleConfig) Then
                ' Every style other than SingleConfig discards the stored value and uses 255, the
                ' null config. The 254 check above must run before this line, or m_UserDefined
                ' could never be set for these styles.
                m_InputConfig = CType(255, Byte)
            Else
                'From standard I should not have 254
                If (m_InputConfig = 254) Then
                    ' Under SingleConfig a 254 is swapped for the config kept in the device
                    ' properties. If that lookup fails, the null config 255 is used and the call
                    ' reports failure.
                    If (dbAccess.Properties_GetItem(tProperty, m_MacNum)) Then
                        'yes go get the user-defined inputconfig
                        m_InputConfig = tProperty.InputConfig
                    Else
                        bValid = False
                        m_InputConfig = 255
                    End If
                End If
            End If

            'OK now according to the version determine if this version allows to detach inputs
            If Not m_HasSerialCards Then
                ' Detaching inputs is tied to serial cards, so any other device gets False
                ' whatever its version.
                m_HasDetachInputs = False
            Else
                m_HasDetachInputs = DEVINFO(m_DevType).CanDetachInputs.HasFeature(m_VersObj)
            End If

            SetDeviceVariables = bValid

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetDeviceVariables = False
        End Try
    End Function

    ''' <summary>
    ''' Controls the setting of the previous and next nav buttons
    ''' </summary>
    Private Function SetNavButtonStates() As Boolean
        Dim bValid As Boolean
        Dim nIndex As Integer

        Try
            'Get the cards active index
            nIndex = cboCardNum.SelectedIndex()

            ' With no selection, or with one card or fewer, both buttons are disabled and the call
            ' still counts as a success.
            If (nIndex < 0) Or (cboCardNum.Items.Count <= 1) Then
                cmdPrevious.Enabled = False
                cmdNext.Enabled = False
                Return True
            End If

            If (nIndex > 0) Then
                cmdPrevious.Enabled = True
            Else
                cmdPrevious.Enabled = False
            End If
            ' Next is enabled everywhere except on the last item. For example, with 3 items and
            ' index 2 only Previous is enabled.
            If (nIndex < (cboCardNum.Items.Count - 1)) Then
                cmdNext.Enabled = True
            Else
                cmdNext.Enabled = False
            End If

            bValid = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            bValid = False
        End Try

        Return bValid
    End Function

    ''' <summary>
    ''' Mimics the total cards supported
    ''' </summary>
    ''' <param name="NeedCount">The number of channel tabs needed</param>
    ''' <returns>True if all tabs added and false if failure.</returns>
    Private Function SetNumTabs(ByVal NeedCount As Integer) As Boolean
        Dim nCurrentTotal As Integer
        Dim nItem As Integer
        Dim tp As TabPage


        SetNumTabs = False
        Try
            ' A negative count is treated as zero, which removes every tab.
            If (NeedCount < 0) Then
                NeedCount = 0
            End If

            nCurrentTotal = TabControl1.TabCount
            If (NeedCount > nCurrentTotal) Then
                ' New tabs continue the numbering. For example, going from 3 to 5 tabs adds "4"
                ' and "5".
                For nItem = (nCurrentTotal + 1) To NeedCount
                    TabControl1.TabPages.Add(nItem.ToString)
                Next nItem

            ElseIf (NeedCount < nCurrentTotal) Then
                ' Tabs are removed from the end backwards, so the index of each page still to be
                ' removed stays valid. Removed pages are disposed here.
                For nItem = nCurrentTotal To (NeedCount + 1) Step -1
                    tp = TabControl1.TabPages(nItem - 1)
                    TabControl1.TabPages.Remove(tp)
                    tp.Dispose()
                    tp = Nothing
                Next nItem
            End If

            ' Titles are renumbered 1..N only when the count changed, so an unchanged set is left
            ' as it is.
            If (TabControl1.TabCount <> nCurrentTotal) Then
                For nItem = 1 To TabControl1.TabCount
                    If (StrComp(TabControl1.TabPages(nItem - 1).Text, nItem.ToString, CompareMethod.Binary) _
                                <> 0) Then
                        TabControl1.TabPages(nItem - 1).Text = nItem.ToString
                    End If
                Next nItem
            End If

            If (TabControl1.TabCount = NeedCount) Then
                SetNumTabs = True
            Else
                SetNumTabs = False
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetNumTabs = False

        Finally
            ' This runs even when the resize failed, so tab widths always fit the current tab
            ' count.
            SetTabPageSize()
        End Try
    End Function

    ''' <summary>
    ''' Controls the size of the tabs depending on how many channels are present
    ''' </summary>
    ''' <returns>True if sizes set correctly false if screw up.</returns>
    Private Function SetTabPageSize() As Boolean
        Dim nMinWidth As Integer
        Dim nMaxWidth As Integer
        Dim nHeight As Integer
        Dim nNewWidth As Integer
        Dim nNumTabs As Integer

        SetTabPageSize = False
        Try
            nMinWidth = Me.m_Scaler.ScaleWidthByCurrent(24)
            nMaxWidth = Me.m_Scaler.ScaleWidthByCurrent(45)
            nHeight = Me.m_Scaler.ScaleHeightByCurrent(18)
            nNewWidth = nMaxWidth

            nNumTabs = TabControl1.TabCount
            If (nNumTabs > 0) Then
                ' Tabs share the control width less one scaled pixel, within 24 to 45 scaled
                ' units. For example, 10 tabs in 400 units give 400 \ 10 - 1 = 39. With no tabs
                ' the maximum width is used.
                nNewWidth = (TabControl1.Width \ nNumTabs) - Me.m_Scaler.ScaleWidthByCurrent(1)
                If (nNewWidth < nMinWidth) Then
                    'Set minimum width for readability
                    nNewWidth = nMinWidth
                ElseIf (nNewWidth > nMaxWidth) Then
                    'Set to max
                    nNewWidth = nMaxWidth
                End If
            End If

            TabControl1.ItemSize = New Size(nNewWidth, nHeight)
            SetTabPageSize = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            SetTabPageSize = False
        End Try
    End Function

    Private Function SetupAutoDestLookup(ByVal DevType As Integer) As Boolean
        Dim bValid As Boolean
        Dim lstCodeInfo As List(Of dbCodeInfo)
        Dim sCode As String
        Dim sDesc As String

        lstCodeInfo = Nothing
        Try

            bValid = True
            Me.m_HasAutoDestLookup = False

            'Stop the updates
            Me.cboValAuto.BeginUpdate()
            Me.cboValSec.BeginUpdate()

            'Clear original
            Me.cboValAuto.Items.Clear()
            Me.cboValSec.Items.Clear()

            'Do we need to do this
            If (DEVINFO(DevType).AutoDestLookup) Then

                'Add from the configured calls.
                If Not (dbAccess.Channels_GetAutoDestItems(lstCodeInfo)) Then
                    bValid = False

                ElseIf lstCodeInfo.Count > 0 Then

                    'Add the null item
                    Me.cboValAuto.AddItem("", "")
                    Me.cboValSec.AddItem("", "")

                    'Add the auto dest items
                    For Each codeInfo As dbCodeInfo In (lstCodeInfo)
                        sCode = codeInfo.DialCode
                        sDesc = codeInfo.Description

                        ' Only codes of CURRENT_CODE_LENGTH are offered. The lookup flag is set
                        ' only if at least one qualifies, so a combo holding just the blank entry
                        ' still leaves it False.
                        If (sCode.Length = CURRENT_CODE_LENGTH) Then
                            Me.m_HasAutoDestLookup = True

                            Me.cboValAuto.AddItem(sCode, sDesc)
                            Me.cboValSec.AddItem(sCode, sDesc)
                        End If
                    Next
                End If
            End If

            Return bValid

        Catch ex As Exception
            bValid = False
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            'Start updates
            Me.cboValAuto.EndUpdate()
            Me.cboValSec.EndUpdate()

            ' Any failure clears the lookup flag, even if some codes were already added.
            If (bValid = False) Then
                Me.m_HasAutoDestLookup = False
            End If
        End Try
    End Function

    Private Function SetupBaseSupervision() As Boolean
        Try
            If m_SuperStyle = SuperviseStyles.Base Then
                chkSuperInputBase.Visible = True
                cmdSuperSettings.Visible = m_SuperSettings  'only show button if the super has settings
                ' The width is always worked out from m_InitConfigWidth, so repeated calls do not
                ' keep shrinking the combo. The 15 scaled units leave a gap before the supervision
                ' controls.
                cboInputConfig.Width = m_InitConfigWidth - chkSuperInputBase.Width - cmdSuperSettings.Width - m_Scaler.ScaleWidthByCurrent(15)
            Else
                chkSuperInputBase.Visible = False
                cmdSuperSettings.Visible = False
                cboInputConfig.Width = m_InitConfigWidth
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets up the id the cards need to check the boot delay
    ''' </summary>
    Private Sub SetupBootDelay()
        Try
            dpBootDelay.Enabled = Me.chkBootDelay.Checked
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Sets up the id dte inputs need to check the dnd duration
    ''' </summary>
    Private Sub SetupDNDDuration()
        Try
            dpDNDDuration.Enabled = Me.chkDNDDuration.Checked
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Sets up the id dte inputs need to check the dnd notify time
    ''' </summary>
    Private Sub SetupDNDNotify()
        Try
            dpDNDNotify.Enabled = Me.chkDNDNotify.Checked
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SetupSMValidate()
        Try
            ' With nothing selected the protocol is taken as 0. Only Https shows the validate
            ' option.
            Dim eProto As DeviceEnums.SMProtocols = CType(0, DeviceEnums.SMProtocols)

            If Me.cboSMProtocol.SelectedItem IsNot Nothing Then
                eProto = CType(CType(Me.cboSMProtocol.SelectedItem, clsItemForList).ItemVal, DeviceEnums.SMProtocols)
            End If

            If eProto = DeviceEnums.SMProtocols.Https Then
                Me.chkSMValidate.Visible = True
            Else
                Me.chkSMValidate.Visible = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Sets up the variable if validity delay is 848.
    ''' </summary>
    Private Sub SetupValidityDelay848()
        Try
            dpValidityDelay848.Enabled = Me.chkValidityDelay848.Checked
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Setup the validity delay for standard.
    ''' </summary>
    Private Sub SetupValidityDelayStnd()
        Try
            dpValidityDelayStnd.Enabled = Me.chkValidityDelayStnd.Checked
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Setup for what size the buttons should be
    ''' </summary>
    Private Sub SetupButtonImages()
        Try
            ' Both branches must set the same controls, so switching image size replaces every
            ' image.
            If Me.m_Scaler.UseLargeImages = True Then
                Me.cmdApply.Image = My.Resources.ApplyLarge
                Me.cmdCancel.Image = My.Resources.CancelLarge
                Me.cmdNext.Image = My.Resources.NavNextLarge
                Me.cmdPrevious.Image = My.Resources.NavPreviousLarge
                Me.cmdClearGroups.Image = My.Resources.BlackXLarge
                Me.cmdDefaultChannel.Image = My.Resources.UndoLarge
                Me.cmdSuperSettings.Image = My.Resources.GearLarge
                Me.cmdAddItem.Image = My.Resources.PencilLarge
                Me.pbVOXInfo.Image = My.Resources.WarningLarge
                Me.pbControlWarn.Image = My.Resources.WarningLarge
            Else
                Me.cmdApply.Image = My.Resources.ApplySmall
                Me.cmdCancel.Image = My.Resources.CancelSmall
                Me.cmdNext.Image = My.Resources.NavNextSmall
                Me.cmdPrevious.Image = My.Resources.NavPreviousSmall
                Me.cmdClearGroups.Image = My.Resources.BlackXSmall
                Me.cmdDefaultChannel.Image = My.Resources.UndoSmall
                Me.cmdSuperSettings.Image = My.Resources.GearSmall
                Me.cmdAddItem.Image = My.Resources.PencilSmall
                Me.pbVOXInfo.Image = My.Resources.WarningSmall
                Me.pbControlWarn.Image = My.Resources.WarningSmall
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Controls the setting of the card list
    ''' </summary>
    ''' <param name="NumInputChannels">The total number of input channels</param>
    ''' <returns>True if sucessful, false if an error occured.</returns>
    Private Function SetupCardList(ByVal NumInputChannels As Integer, ByVal NumStndInputs As Integer) As Boolean
        Dim bValid As Boolean
        Dim eItem As Integer
        Dim nItem As Integer
        Dim nItemIndex As Integer
        Dim sDesc As String
        Dim govCardInfo As VCSDevice.CardItem
        Dim nCardNum As Integer
        Dim nCardType As Integer
        Dim nNumExits As Integer
        Dim bHasMatch As Boolean
        Dim lstCards As List(Of dbSerialCard) = Nothing

        Try

            bValid = True
            ' With no requested or remembered card, the first item ends up selected.
            nItemIndex = 0
            bHasMatch = False

            If (Me.m_CardInfo Is Nothing) Then
                Me.m_CardInfo = New Dictionary(Of Integer, VCSDevice.CardItem)
            Else
                'Erase all elements
                Me.m_CardInfo.Clear()
            End If


            Me.cboCardNum.BeginUpdate()
            Me.cboCardNum.Items.Clear()

            'Check to see if this isn't a serial card device
            If (Not (Me.m_HasSerialCards)) Then

                'Check to see if input channel mode
                If (Me.m_ConfigStyle = DeviceEnums.InputConfigStyles.MultiConfig And NumInputChannels > 0) Then

                    'bx-186 - input channels each will handle whether the config combo should be show

                    Me.PanelCard.Visible = True
                    Me.lblCardNum.Text = "Input Channel:"

                    For eItem = 1 To NumInputChannels
                        nCardNum = eItem - 1
                        'Add the card item to the list
                        nItem = Me.cboCardNum.Items.Add(New clsItemForList(nCardNum, eItem.ToString, NumStndInputs))

                        ' A requested card number takes the selection first. Otherwise the last
                        ' card used on this same box is reselected.
                        If (Me.m_InitCardNum <> -1) And (nCardNum = Me.m_InitCardNum) Then
                            nItemIndex = nItem
                            bHasMatch = True

                        ElseIf (Not bHasMatch) And ((Me.m_MacNum = Me.m_LastMacNum) And (nCardNum = Me.m_LastCardNum)) Then
                            nItemIndex = nItem
                        End If
                    Next eItem

                Else

                    'HIDE and display standard inputs
                    Me.PanelCard.Visible = False
                    ' Without per-channel mode the list holds one hidden item, so callers can
                    ' still read the standard input count from the selection.
                    Me.cboCardNum.Items.Add(New clsItemForList(0, "1", NumStndInputs))
                End If
            Else

                Me.PanelCard.Visible = True
                Me.lblCardNum.Text = "Active Card:"

                'Add the serial card channels
                If Not (dbAccess.SerialCards_GetAllForBox(Me.m_MacNum, lstCards)) Then
                    bValid = False

                ElseIf lstCards IsNot Nothing AndAlso lstCards.Count > 0 Then
                    'Anythign to do?
                    For Each dbCard As dbSerialCard In (lstCards)
                        nCardNum = dbCard.CardNum
                        nCardType = dbCard.CardType

                        'Is this card active
                        If (nCardType <> VCSDevice.VCSDeviceInfo.CardTypes.None And nCardType <> VCSDevice.VCSDeviceInfo.CardTypes.Unknown) Then
                            If (Not (DEVINFO(Me.m_DevType).CardInfo Is Nothing)) Then
                                govCardInfo = DEVINFO(Me.m_DevType).CardInfo.GetItem(CType(nCardType, VCSDevice.VCSDeviceInfo.CardTypes))
                                If (Not (govCardInfo Is Nothing)) Then

                                    'Return if this card has a talkback
                                    If (govCardInfo.IsTalkback = True) Then
                                        'We have a talkback card
                                        nNumExits = govCardInfo.NumTalkback
                                        If (nNumExits > 0) Then
                                            'Add the card item to the list
                                            sDesc = (nCardNum + 1).ToString & " - " & govCardInfo.Description
                                            nItem = Me.cboCardNum.Items.Add(New clsItemForList(nCardNum, sDesc, nNumExits))
                                            ' Dictionary.Add throws if two records share a card
                                            ' number. The catch then returns False with the list
                                            ' only partly filled.
                                            Me.m_CardInfo.Add(nCardNum, govCardInfo)

                                            ' A requested card wins only when the requested port
                                            ' exists on it, that is 0 <= m_InitPortNum <
                                            ' nNumExits. Once it matches, bHasMatch stops later
                                            ' last-selected cards from taking the selection.
                                            If (Me.m_InitCardNum <> -1) And (nCardNum = Me.m_InitCardNum) Then
                                                If (Me.m_InitPortNum >= 0) And (Me.m_InitPortNum < nNumExits) Then
                                                    nItemIndex = nItem
                                                    bHasMatch = True
                                                End If
                                            End If

                                            If Not bHasMatch Then
                                                If ((Me.m_MacNum = Me.m_LastMacNum) And (nCardNum = Me.m_LastCardNum)) Then
                                                    'This was last selected
                                                    nItemIndex = nItem
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If

            Me.cboCardNum.EndUpdate()
            If Me.cboCardNum.Items.Count > 0 Then
                Me.cboCardNum.SelectedIndex = nItemIndex
            End If

            Return bValid

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            Me.cboCardNum.EndUpdate()
            ' This runs even after a failure, so the Previous and Next buttons always match
            ' whatever the list now holds.
            Me.SetNavButtonStates()
        End Try
    End Function

    ''' <summary>
    ''' Sets up the channel list
    ''' </summary>
    ''' <param name="NumStndChannels"></param>
    ''' <returns></returns>
    Private Function SetupChannelList(ByVal NumStndChannels As Integer) As Boolean
        Dim bValid As Boolean
        Dim eItem As Integer
        Dim nItem As Integer
        Dim govCardInfo As VCSDevice.CardItem
        Dim nCardNum As Integer
        Dim nCardType As Integer
        Dim nNumExits As Integer
        Dim eCount As Integer
        Dim sDesc As String
        Dim nChnlIndex As Integer
        Dim lstCards As List(Of dbSerialCard) = Nothing

        Try

            bValid = True

            Me.cboChannel.BeginUpdate()
            Me.cboChannel.Items.Clear()
            ' This is cleared along with the items because an index into the old list means
            ' nothing after the rebuild.
            Me.m_MissingChnlIndex = -1

            'Check to see if this isn't a serial card device
            If (Not (Me.m_HasSerialCards)) Then

                If (NumStndChannels > 0) Then
                    For eItem = 1 To NumStndChannels
                        nChnlIndex = eItem - 1
                        sDesc = DEVINFO.GetPortIndexString(Me.m_DevType, nChnlIndex, -1)
                        nItem = Me.cboChannel.Items.Add(New clsItemForList(nChnlIndex, sDesc))
                    Next eItem
                End If

            ElseIf Not (dbAccess.SerialCards_GetAllForBox(Me.m_MacNum, lstCards)) Then
                'Add the serial card channels
                bValid = False

            ElseIf lstCards IsNot Nothing AndAlso lstCards.Count > 0 Then
                'Anythign to do?
                For Each dbCard As dbSerialCard In (lstCards)
                    nCardNum = dbCard.CardNum
                    nCardType = dbCard.CardType

                    'Is this card active
                    If (nCardType <> VCSDevice.VCSDeviceInfo.CardTypes.None And nCardType <> VCSDevice.VCSDeviceInfo.CardTypes.Unknown) Then
                        If (Not (DEVINFO(Me.m_DevType).CardInfo Is Nothing)) Then
                            govCardInfo = DEVINFO(Me.m_DevType).CardInfo.GetItem(CType(nCardType, VCSDevice.VCSDeviceInfo.CardTypes))
                            If (Not (govCardInfo Is Nothing)) Then

                                'Return if this card has a talkback
                                If (govCardInfo.IsTalkback = True) Then
                                    'We have a talkback card
                                    nNumExits = govCardInfo.NumTalkback
                                    If (nNumExits > 0) Then
                                        For eCount = 0 To (nNumExits - 1)
                                            ' Card-relative exits are turned into absolute port
                                            ' numbers. A negative result means no port and is not
                                            ' listed.
                                            nChnlIndex = VCSDevice.VCSCardInfo.GetAbsPort(nCardNum, eCount)

                                            If (nChnlIndex >= 0) Then
                                                sDesc = DEVINFO.GetPortIndexString(Me.m_DevType, nChnlIndex, -1)
                                                nItem = Me.cboChannel.Items.Add(New clsItemForList(nChnlIndex, sDesc))
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            'Anythign to do?
            If (Me.cboChannel.Items.Count > 0) Then
                Me.cboChannel.SelectedIndex = 0
            End If

            Return bValid

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            Me.cboChannel.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' Sets up the configuration list
    ''' </summary>
    ''' <returns></returns>
    Private Function SetupConfigList() As Boolean
        Dim bValid As Boolean
        Dim sDesc As String
        Dim nItems As Integer
        Dim nItem As Integer
        Dim bShow As Boolean
        Dim bEnabled As Boolean
        Dim bStyleUsesConfig As Boolean

        Try

            bValid = True

            ' This is reset on every build so a countdown item from an earlier device cannot
            ' survive.
            m_CountdownItem = Nothing
            m_CountdownIndex = -1

            bStyleUsesConfig = StyleUsesConfig(m_ConfigStyle)
            If (bStyleUsesConfig) Then
                ' The selector is editable only on sample devices or when the box holds a
                ' user-defined config. If the style does not use configs, bEnabled stays False.
                If VoipDeviceInfo.DeviceInfo.IsSampleDevice(m_MacNum) Then
                    bEnabled = True
                ElseIf m_UserDefined Then
                    bEnabled = True
                Else
                    bEnabled = False
                End If
            End If

            'The button will control the visible state of the selector too
            cmdCopyConfig.TabStop = False 'Turn off tabstop so children get tabstops (do not want parent button to get tabstop)
            PanelConfig.Visible = bStyleUsesConfig
            lblInputConfig.Visible = bStyleUsesConfig
            cboInputConfig.Visible = bStyleUsesConfig
            cmdCopyConfig.Visible = bStyleUsesConfig
            cboInputConfig.Enabled = bEnabled
            'Leaving the button not having a tabstop makes
            'it not behave correctly in command buttons in stepList control
            cmdCopyConfig.TabStop = True 'Restore tabstop

            'Stop updates to combobox
            Me.cboInputConfig.BeginUpdate()

            Me.cboInputConfig.Items.Clear()

            'Always add null input config item
            sDesc = VoipDeviceInfo.DeviceInfo.GetInputConfigDesc(255, "True")
            ' The null item (255) is always first and selected, so the combo has a valid selection
            ' even when configs are hidden or none match.
            nItem = Me.cboInputConfig.Items.Add(New clsItemForList(DeviceEnums.InputConfigs.Unknown, sDesc, m_NumInputs))
            'select it
            Me.cboInputConfig.SelectedIndex = 0

            If (bStyleUsesConfig) Then
                Dim iRes As List(Of Integer) = VoipDeviceInfo.DeviceInfo.GetInputConfigTypes(CType(m_DevType, DeviceEnums.DeviceTypes))
                If (iRes IsNot Nothing) Then
                    'Add arg types to menu
                    For Each nItem In iRes
                        bShow = True
                        sDesc = VoipDeviceInfo.DeviceInfo.GetInputConfigDesc(nItem, "True")
                        If (sDesc.Length > 0) Then
                            nItems = VoipDeviceInfo.DeviceInfo.GetTBInputCount(CType(nItem, DeviceEnums.InputConfigs))

                            If (m_UserDefined) Then
                                ' For a user-defined config, configs needing more inputs than the
                                ' device has are left out. For example, a 4-input config is hidden
                                ' on a 2-input device.
                                If (nItems > Me.m_NumInputs) Then
                                    bShow = False
                                End If
                            End If
                            If (bShow) Then
                                If (nItem = DeviceEnums.InputConfigs.VolumeUpDown) Then
                                    If (Not DEVINFO(m_DevType).Inputs_VolumeUpDown.HasFeature(m_FeatSet, m_VersObj)) Then
                                        bShow = False
                                    End If
                                End If
                            End If
                            If (bShow) Then
                                ' The signal countdown config never goes into the combo. In
                                ' per-channel style, with the feature present, it is only kept in
                                ' m_CountdownItem for use elsewhere.
                                If (nItem = DeviceEnums.InputConfigs.CountdownTimer) Then
                                    bShow = False
                                    If m_ConfigStyle = DeviceEnums.InputConfigStyles.MultiConfig Then
                                        If (DEVINFO(m_DevType).SignCD_Main.HasFeature(m_FeatSet, m_VersObj)) Then
                                            m_CountdownItem = New clsItemForList(nItem, sDesc, nItems)
                                        End If
                                    End If
                                End If
                            End If
                            If (bShow) Then
                                'Add the arg type to the menu control
                                Me.cboInputConfig.Items.Add(New clsItemForList(nItem, sDesc, nItems))
                            End If
                        End If
                    Next
                End If

                'Make sure we select the correct item
                If SelectComboByValue(Me.cboInputConfig, m_InputConfig) = False Then
                    bValid = False
                    'Assign our value, so we can select it later if the user selects the item from the combo
                    m_InputConfig = CType(255, Byte)
                End If
            End If

            Return bValid

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            'Stop updates to combobox
            Me.cboInputConfig.EndUpdate()
        End Try
    End Function

    Private Function SetupControlList() As Boolean
        Dim bValid As Boolean
        Dim blankItem As dbCodeMap
        Dim lstDbMaps As List(Of dbCodeMap) = Nothing
        Dim lstRlyMaps As List(Of dbCodeMap) = Nothing
        Dim lstRlyGrp As List(Of dbCodeMap) = Nothing

        Try
            bValid = True


            'Prep the combo
            Me.m_MissingCtrlIndex = -1
            Me.cboControl.Items.Clear()
            Me.cboControl.BeginUpdate()

            'Always add the blank item
            blankItem = New dbCodeMap
            blankItem.IsEmtpyItem = True
            blankItem.DialCode = ""
            blankItem.Description = "None"
            Me.cboControl.Items.Add(blankItem)

            'Only add control items if the device has 848 style values
            If (Me.m_Use848Values = True) Then

                'ok get the names of the control groups that have members.
                'Relay groups can not have members added if the config is not setup
                'correctly which ideally should be enforced in this tool. This will
                'ensure the end user does not set such a config. Only possible from
                'someone using a raw db file and managed to add a config e.g. No ID
                'with an entry in the member list...
                If Not (dbAccess.RelayGroupMems_GetGroupsWithMems(Me.m_MemCtrlGroups)) Then
                    bValid = False
                    ' With no member list, SetupControlWarning cannot tell empty groups apart, so
                    ' it shows no warning.
                    Me.m_MemCtrlGroups = Nothing
                End If

                'Add relays first
                If Not (dbAccess.Relays848_GetAllForMap(True, lstRlyMaps)) Then
                    bValid = False
                ElseIf (lstRlyMaps.Count > 0) Then
                    For Each dbMap As dbCodeMap In (lstRlyMaps)
                        'Add the relay to the combo 
                        If (String.IsNullOrWhiteSpace(dbMap.CodeString) = False) Then
                            Me.cboControl.Items.Add(dbMap)
                        End If
                    Next
                End If


                'load control groups
                If Not (dbAccess.RelayGroup_GetAllForMap(lstRlyGrp)) Then
                    bValid = False
                ElseIf (lstRlyGrp.Count > 0) Then
                    For Each dbMap As dbCodeMap In (lstRlyGrp)
                        'Add the array control to the combo
                        If (String.IsNullOrWhiteSpace(dbMap.CodeString) = False) Then
                            Me.cboControl.Items.Add(dbMap)
                        End If
                    Next
                End If


                'Add server inputs
                If Not (dbAccess.Channels_GetAllServerInputs(lstDbMaps)) Then
                    bValid = False
                ElseIf (lstDbMaps.Count > 0) Then
                    For Each dbMap As dbCodeMap In (lstDbMaps)
                        'Add the server input references to the combo
                        If (String.IsNullOrWhiteSpace(dbMap.CodeString) = False) Then
                            Me.cboControl.Items.Add(dbMap)
                        End If
                    Next
                End If
            End If

            Return bValid

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally
            Me.cboControl.EndUpdate()
        End Try
    End Function

    Private Sub SetupControlWarning()
        Dim bWarn As Boolean = False

        Try

            'Determine if an invalid control is selected
            If Not (Me.cboControl.SelectedItem Is Nothing) Then
                Dim selItem As dbCodeMap = CType(Me.cboControl.SelectedItem, dbCodeMap)

                If (selItem.IsEmtpyItem = False) Then
                    If (selItem.CodeString.Length > 0) Then
                        ' Only a control group missing from the list of groups that have members
                        ' raises the warning. Relays and server inputs never do.
                        If (selItem.MapFormat = DeviceEnums.CodeMapFormats.CtrlGroup) Then
                            If (Me.m_MemCtrlGroups IsNot Nothing) Then
                                If Not (Me.m_MemCtrlGroups.Contains(selItem.DialCode)) Then
                                    bWarn = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' This is set in Finally so the warning icon is always updated. When nothing is
            ' selected or the check throws early, the icon is hidden.
            Me.pbControlWarn.Visible = bWarn
        End Try
    End Sub

#End Region

End Class
