' Hosts a dialog that sends a test page, an audio file and/or a text message, through a
' VoipComm.clsUDPAudio object, either to one chosen group or to a live set of device channels
' under the "AUTO" pseudo-group. Load creates the audio object and fills the combo lists from
' dbAccess and the registry, then selects a scope and a group; each selection rewrites the address
' and port boxes. Start validates the boxes, builds a VoipPageSettings and runs SendVoipPage on a
' worker through delegate BeginInvoke; PageComplete returns the result to the UI thread through
' SetPageNotActive. The flags m_ArePaging and m_Stopping gate the audio events and trackbar
' seeking. External callers can add or remove auto channels under m_AutoLock, even during a page,
' and those changes reach the running page.
Imports System.IO
Imports System.Threading
Imports VoipShell

''' <summary>
''' Callers set the public properties before the form is shown, because Load reads them once to
''' build the scope, group and key lists.
''' </summary>
Friend Class frmSamplePage
    Inherits System.Windows.Forms.Form
    '
    Private Class clsAutoChannel
        ''' <summary>
        ''' One record per device channel in the auto group, stored in m_AutoChannels. Its fields
        ''' are copied into a VoipAudioItem when an auto page starts, when a channel joins a running
        ''' page, and when it is removed from one.
        ''' </summary>
        Public Property MacNum As String = ""
        ''' <summary>
        ''' Combined with MacNum by BuildItemKey to form the dictionary key, so one device can hold
        ''' several channels.
        ''' </summary>
        Public Property Channel As Integer = 0 'Not Needed, but could be used as a key
        Public Property IPAddr As String = ""
        Public Property DialCode As String = ""
        ''' <summary>
        ''' Filled from m_ActiveKeys for the device's MacNum when the channel is added. It stays an
        ''' empty string when that device has no active key.
        ''' </summary>
        Public Property EncryptKey As String = ""
    End Class
    '
    Private Const ImgPlus As Integer = 0
    Private Const ImgMinus As Integer = 1

    ''' <summary>
    ''' One-based OpenFileDialog FilterIndex values. They match the order of the filter string built
    ''' in SetupForm: wav, raw, g722, then the all-files entry.
    ''' </summary>
    Private Const WAV_FILTER As Integer = 1
    Private Const RAW_FILTER As Integer = 2
    Private Const G722_FILTER As Integer = 3
    Private Const ALL_FILTER As Integer = 4

    ''' <summary>
    ''' Group ID of the pseudo-group made in GetAudioGroups. Choosing it sends one Channel item per
    ''' auto channel instead of one Group item, and it disables text pages. It is never saved to the
    ''' registry as the last group.
    ''' </summary>
    Private Const AUTO_GROUP_ID As String = "AUTO"
    Private Const DEFAULT_TEXT_MSG As String = "Test Page Active"

    ''' <summary>
    ''' Shared, so the choice outlives each instance of the form within the process. When it equals
    ''' ALL_FILTER, cmdBrowse_Click keeps the all-files filter instead of matching the file's
    ''' extension.
    ''' </summary>
    Private Shared m_LastFilter As Integer = WAV_FILTER
    ''' <summary>
    ''' Shared across form instances and set only after a non-auto page has started.
    ''' FillEncryptionList selects the matching key first. An empty value forces the "None" entry,
    ''' and this initial value matches no entry, so the most-used key wins.
    ''' </summary>
    Private Shared m_LastEncryptKey As String = "UNDEFINED"

    ''' <summary>
    ''' Set by MouseDown and cleared by MouseUp. While it is set, progress updates from the audio
    ''' object leave the trackbar alone so the thumb is not pulled from under the user.
    ''' </summary>
    Private m_ProgressMouseDown As Boolean
    ''' <summary>
    ''' Set by the Scroll event during a drag. MouseUp then seeks to the dragged value, and
    ''' MouseClick backs off so it does not seek a second time.
    ''' </summary>
    Private m_ProgressScrolling As Boolean

    '********************** Public properties that can be set before showing the dialog
    Private m_AllowAutoGroup As Boolean = False 'Indicates the Auto group is allowed as a group selection
    ''' <summary>
    ''' Set by FillEncryptionList only when at least one real key entry was added; the "None" entry
    ''' does not count. EncryptKeyComboAllowed requires it.
    ''' </summary>
    Private m_HasEncryptKeys As Boolean = False
    ''' <summary>
    ''' When the scope selected in cboScope has the same ScopeID, this item's addresses and ports
    ''' replace the scope's own. With ForceScope it also locks the scope combo and the address
    ''' boxes.
    ''' </summary>
    Private m_ForcedItem As VoipDataAccess.DataItems.dbScopeItem = Nothing
    Private m_ForceScope As Boolean = False 'Indicates that only a single scope is allowed
    ''' <summary>
    ''' Limits m_AutoChannels to its first channel. It also stops GetAudioGroups from loading
    ''' database groups and limits the scope combo to the Local entry. Together with AllowAutoGroup
    ''' it enables unicast audio and the key combo for the auto group.
    ''' </summary>
    Private m_SingleAutoChannel As Boolean = False
    ''' <summary>
    ''' Device whose active encryption key and V2 network addresses feed the key list and the Local
    ''' scope in single-channel auto mode.
    ''' </summary>
    Private m_SingleAutoMacNum As String = ""
    ''' <summary>
    ''' When true, choosing a group moves cboPriority to that group's stored priority.
    ''' </summary>
    Private m_UseGroupPriority As Boolean = True

    ''' <summary>
    ''' Group of the page now running, or empty when idle. AddAutoChannel and RemoveAutoChannel
    ''' change the live page only when this equals AUTO_GROUP_ID.
    ''' </summary>
    Private m_ActiveGroupID As String = ""
    ''' <summary>
    ''' True while the selected group has its own multicast address and port. Then the control
    ''' address and port come from the scope's Address2 and Port2, and VerifySettings checks only
    ''' the audio pair.
    ''' </summary>
    Private m_AltAudioAddr As Boolean = False
    ''' <summary>
    ''' Set by StopPagingOnForm and cleared by SetPageActive. While it is set, late events from the
    ''' audio object and trackbar seeks are ignored.
    ''' </summary>
    Private m_Stopping As Boolean = False
    ''' <summary>
    ''' Set on the UI thread before BeginInvoke and cleared as the last step of SetPageNotActive,
    ''' also on the UI thread. FormClosing waits for it to clear.
    ''' </summary>
    Private m_ArePaging As Boolean = False 'True if paging our file
    ''' <summary>
    ''' Multicast TTL handed to the audio object. SetupForm replaces it with the TTL from the
    ''' network options when they load.
    ''' </summary>
    Private m_TTL As Integer = DEF_NET_TTL
    ''' <summary>
    ''' Makes the group and scope SelectedIndexChanged handlers return at once while FillGroupList
    ''' clears and refills cboGroup.
    ''' </summary>
    Private m_IgnoreClicks As Boolean = False
    ''' <summary>
    ''' Once set, AddAutoChannel and RemoveAutoChannel return without touching the channel set, and
    ''' SetPageNotActive no longer expands the form.
    ''' </summary>
    Private m_FormClosing As Boolean = False
    ''' <summary>
    ''' Current layout. pb1_Click toggles it through SetupCollapsed.
    ''' </summary>
    Private m_IsCollapsed As Boolean = False
    ''' <summary>
    ''' Records that the user collapsed the form with pb1. SetPageNotActive then leaves it collapsed
    ''' instead of expanding it after a page.
    ''' </summary>
    Private m_UserCollapsed As Boolean = False
    ''' <summary>
    ''' Form height and panel tops taken in Load before any collapse. SetupCollapsed restores them
    ''' and computes the collapsed height from them.
    ''' </summary>
    Private m_OrigHeight As Integer = 0
    Private m_OrigCtrlTop As Integer = 0
    Private m_OrigProgressTop As Integer = 0
    ''' <summary>
    ''' SampleAudio folder under the application path. cmdBrowse_Click opens it when no valid file
    ''' is known.
    ''' </summary>
    Private m_DefaultPath As String = ""
    ''' <summary>
    ''' Fallback audio file used by FillFileBox and cmdBrowse_Click when the remembered file is
    ''' missing.
    ''' </summary>
    Private m_DefaultFile As String = ""
    ''' <summary>
    ''' Tracks the current DPI scale factor. It supplies the scaled thumb margin, the spacing when
    ''' collapsed, and the choice between large and small images.
    ''' </summary>
    Private m_Scaler As GuiScaler = New GuiScaler
    ''' <summary>
    ''' Created in Load and disposed in FormClosing. Almost every paging action goes through it.
    ''' </summary>
    Private m_UDPAudio As VoipComm.clsUDPAudio
    ''' <summary>
    ''' Read once in Load. When true, the audio-processing checkbox is shown and the file dialog
    ''' offers all files instead of only the three known audio extensions.
    ''' </summary>
    Private m_HasConverter As Boolean = False
    ''' <summary>
    ''' Kept in a field because PageComplete has to call EndInvoke on the same delegate that started
    ''' the asynchronous call. SetPageNotActive clears it.
    ''' </summary>
    Private m_Deleg As VoipComm.clsUDPAudio.SendVoipPageDelegate
    '
    Private m_AutoLock As Object = New Object
    ''' <summary>
    ''' Every selectable group, with the AUTO pseudo-group first when it is allowed. FillGroupList
    ''' shows only the groups whose ScopeID matches the selected scope.
    ''' </summary>
    Private m_GroupRecs As List(Of VoipDataAccess.DataItems.dbGroup) = Nothing
    ''' <summary>
    ''' Keyed by BuildItemKey; for example MacNum "ABC" with Channel 2 gives "ABC,2". The dictionary
    ''' is created by InitAutoChannels, or on the first AddAutoChannel, and is set to Nothing when
    ''' the form closes.
    ''' </summary>
    Private m_AutoChannels As Dictionary(Of String, clsAutoChannel) '$"{MacNum},{Channel}", $"{MacNum},{DialCode}"
    ''' <summary>
    ''' Active encryption key for each device MacNum. InitAutoChannels loads it once, and it is read
    ''' as channels are added.
    ''' </summary>
    Private m_ActiveKeys As Dictionary(Of String, String) = Nothing '$"{MacNum}", $"{EncryptKey}"
    '========================================================================================
    Public Sub New()
        '
        ' This call is required by the Windows Form Designer.
        '
        InitializeComponent()
        '
        ' Add any initialization after the InitializeComponent() call.
        '
    End Sub
    '
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        ' WinForms calls this when it scales the form for DPI. The scaler records the factor
        ' first, so that SetupButtonImages can choose the image size for the new scale.
        Try
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub frmSamplePage_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' The order matters: the original geometry is taken before anything collapses, and the
        ' audio object must exist before its converter is queried. SetupForm needs m_HasConverter
        ' for its file filters and checkbox layout.
        Try
            m_FormClosing = False
            m_IsCollapsed = False
            m_UserCollapsed = False
            m_OrigHeight = Me.Height
            m_OrigCtrlTop = PanelControls.Top
            m_OrigProgressTop = PanelProgress.Top
            lblVolume.Text = ""
            pb1.SizeMode = PictureBoxSizeMode.Zoom
            pb1.Image = ImageList1.Images(ImgMinus)
            Me.Icon = My.Resources.BoxGray
            '
            '******************************** Setup Page Progress
            Call CreateAudioControl()
            ' A new default PageProgressArgs resets the trackbar and the length and position
            ' labels to their idle state.
            Call SetPageProgress(New VoipComm.PageProgressArgs)
            '
            '******************************** Setup General Settings
            m_HasConverter = m_UDPAudio.AudioConverterInstalled()
            m_DefaultPath = VoipShared.PATH_APP & "SampleAudio\"
            m_DefaultFile = m_DefaultPath & "DualChime.wav"
            ' Puts the buttons into their idle state. A Result of True makes SetResultMsg clear
            ' the status bar instead of showing an error.
            Call SetPageNotActive(True, VoipComm.clsUDPAudio.FileCodes.Unknown, "")
            ' A failed setup does not stop the form. Whatever lists did fill stay usable, and the
            ' Dialog keeps showing.
            If (SetupForm() = False) Then
                '$ No need to show error message
            End If
            '
            If Me.Modal Then
                ' A modal dialog cannot be minimized. A modeless one can, and it is moved next to
                ' its owner.
                Me.MinimizeBox = False
            Else
                Me.MinimizeBox = True
                If (Me.Owner IsNot Nothing) Then
                    ' Screen.GetBounds returns the bounds of the monitor showing the owner, so the
                    ' form opens 5 pixels in from that monitor's top-left corner.
                    Dim rcScreen As Rectangle = Screen.GetBounds(Owner)
                    Me.Left = rcScreen.Left + 5
                    Me.Top = rcScreen.Top + 5
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' Reset even when Load throws, so the combo handlers are not left muted.
            m_IgnoreClicks = False
        End Try
    End Sub
    '
    Private Sub frmSamplePage_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' The flag is set first so that AddAutoChannel and RemoveAutoChannel stop changing the set
        ' while the page is torn down.
        Try
            m_FormClosing = True
            Call StopPagingOnForm()
            ' PageComplete reaches SetPageNotActive through Me.Invoke, which waits for the UI
            ' thread. DoEvents lets that call run, so m_ArePaging can clear and this loop can end.
            ' The loop polls every 50 ms.
            While m_ArePaging
                Thread.Sleep(50)
                Application.DoEvents()
            End While
            ' Runs only after the page has finished, so the audio object is not disposed under a
            ' running SendVoipPage.
            DestroyAudioControl()
            '
            SyncLock m_AutoLock
                ' Taken under the lock because an external thread may still be inside
                ' AddAutoChannel or RemoveAutoChannel.
                If (m_AutoChannels IsNot Nothing) Then
                    m_AutoChannels.Clear()
                    m_AutoChannels = Nothing
                End If
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Public Property AllowAutoGroup As Boolean
        Get
            ' Read by GetAudioGroups, FillGroupList, SetupForScope and FillEncryptionList during
            ' Load, so a later change does not rebuild the lists.
            Return m_AllowAutoGroup
        End Get
        Set(value As Boolean)
            m_AllowAutoGroup = value
        End Set
    End Property
    '
    Public Property ForcedItem As VoipDataAccess.DataItems.dbScopeItem
        Get
            ' Compared by ScopeID against the scopes listed in SetupForScope. It is used only
            ' while ForceScope is true.
            Return m_ForcedItem
        End Get
        Set(value As VoipDataAccess.DataItems.dbScopeItem)
            m_ForcedItem = value
        End Set
    End Property
    '
    Public Property ForceScope As Boolean
        Get
            ' When true, and ForcedItem matches a listed scope, that scope is selected and the
            ' scope and address controls are disabled.
            Return m_ForceScope
        End Get
        Set(value As Boolean)
            m_ForceScope = value
        End Set
    End Property
    '
    Public Property SingleAutoChannel As Boolean
        Get
            ' Set this before channels are added through AddAutoChannel, since the limit to one
            ' channel is applied as each channel arrives.
            Return m_SingleAutoChannel
        End Get
        Set(value As Boolean)
            m_SingleAutoChannel = value
        End Set
    End Property
    '
    Public Property SingleAutoMacNum As String
        Get
            ' Used only when both AllowAutoGroup and SingleAutoChannel are set.
            Return m_SingleAutoMacNum
        End Get
        Set(value As String)
            m_SingleAutoMacNum = value
        End Set
    End Property
    '
    Public Property UseGroupPriority As Boolean
        Get
            ' Applied in SetupForSelectedGroup each time the group selection changes.
            Return m_UseGroupPriority
        End Get
        Set(value As Boolean)
            m_UseGroupPriority = value
        End Set
    End Property
    '
    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Try
            ' Close raises FormClosing, which stops any running page and waits for it before the
            ' form goes away.
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
        ' Picks the dialog's start folder in order: the folder of the file in the text box if that
        ' file exists, then the default file's folder, then the default folder, then the
        ' application path. For example, an existing "C:\a\b.raw" with the WAV filter last used
        ' opens C:\a with the RAW filter.
        Dim sExtension As String
        Dim sFilePath As String
        Dim sInitPath As String
        Dim bFileValid As Boolean = False
        Try
            Call SetStatusMsg("", WORK_COLOR)
            sFilePath = Trim(txtAudioFile.Text)
            If (Len(sFilePath) > 0) Then
                If (File.Exists(sFilePath)) Then bFileValid = True
            End If
            ' The case-insensitive comparison skips a second check of the default file when the
            ' text box already named it and it was missing.
            If ((bFileValid = False) AndAlso (UCase(sFilePath) <> UCase(m_DefaultFile))) Then
                If (File.Exists(m_DefaultFile)) Then
                    sFilePath = m_DefaultFile
                    bFileValid = True
                End If
            End If
            If (bFileValid = False) Then
                If (Directory.Exists(m_DefaultPath)) Then
                    sInitPath = m_DefaultPath
                Else
                    sInitPath = VoipShared.PATH_APP
                End If
            Else
                sInitPath = Path.GetDirectoryName(sFilePath)
                sExtension = LCase(Path.GetExtension(sFilePath))
                ' Once the user has picked the all-files filter it is kept, whatever the current
                ' file's extension.
                If (m_LastFilter = ALL_FILTER) Then
                    OFD1.FilterIndex = ALL_FILTER
                Else
                    Select Case sExtension
                        Case ".wav"
                            OFD1.FilterIndex = WAV_FILTER
                        Case ".raw"
                            OFD1.FilterIndex = RAW_FILTER
                        Case ".g722"
                            OFD1.FilterIndex = G722_FILTER
                        Case Else
                            OFD1.FilterIndex = ALL_FILTER
                    End Select
                End If
            End If
            ' Cleared so the dialog does not offer the previous name and opens in
            ' InitialDirectory.
            OFD1.FileName = ""
            OFD1.InitialDirectory = sInitPath
            OFD1.Title = "Select Audio File"
            OFD1.ShowHelp = False
            OFD1.CheckFileExists = True
            ' Cancel leaves the text box and the remembered filter unchanged.
            If (OFD1.ShowDialog() <> DialogResult.OK) Then Exit Sub
            sFilePath = OFD1.FileName
            txtAudioFile.Text = sFilePath
            If (Len(txtAudioFile.Text) > 0) Then
                ' Moves the caret to the end so a long path shows its file name instead of its
                ' drive.
                txtAudioFile.SelectionStart = Len(txtAudioFile.Text)
                txtAudioFile.ScrollToCaret()
            End If
            m_LastFilter = OFD1.FilterIndex
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub cmdStartPage_Click(sender As Object, e As EventArgs) Handles cmdStartPage.Click
        Dim bAudioFile As Boolean
        Dim bSaveEncryptKey As Boolean
        Dim FileCode As VoipComm.clsUDPAudio.FileCodes
        '
        Dim sGroupID As String = ""
        Dim sTextMsg As String = ""
        Dim sUnicastIP As String
        Dim bAltAudioAddr As Boolean
        Dim oItem As VoipComm.VoipAudioItem
        Dim oAutoChannel As clsAutoChannel
        Dim oScopeItem As VoipDataAccess.DataItems.dbScopeItem
        Dim sResultMsg As String = ""
        Dim res As IAsyncResult = Nothing
        Try
            ' Guards against a second start while a page is running, because the Start button may
            ' still receive a click.
            If (m_ArePaging = True) Then Exit Sub
            '
            Dim oSettings As New VoipComm.VoipPageSettings
            '
            bAltAudioAddr = m_AltAudioAddr 'This is a group setting selected with the group
            ' VerifySettings shows its own message box and returns that fact through its ByRef
            ' argument. The generic message appears only when validation failed without showing
            ' one.
            If (VerifySettings(bAltAudioAddr, bAudioFile) = False) Then
                If (bAudioFile = False) Then
                    MsgBox("The settings requested for the page could not be validated.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Data Error")
                End If
                Exit Sub
            End If
            ' Any exception in this block leaves res as Nothing, so the code below returns the
            ' form to idle instead of saving settings.
            Try
                ' VerifySettings has already required a selected group, so the cast has a dbGroup
                ' to work on.
                sGroupID = CType(cboGroup.SelectedItem, VoipDataAccess.DataItems.dbGroup).GroupID 'validate group
                oSettings.GroupID = sGroupID
                oSettings.AudioFileName = If(chkAudioFile.Checked, Trim(txtAudioFile.Text), "")
                ' Sets m_ArePaging before the worker starts, so events from the audio object are
                ' not ignored as stale. It also locks the settings while the page runs.
                Call SetPageActive(sGroupID, oSettings.AudioFileName)
                '
                m_UDPAudio.TTL = m_TTL
                ' The audio object receives the TTL, the alternate-address flag, the audio and
                ' control endpoints, and the local IP before the page starts.
                m_UDPAudio.AltAudioAddr = bAltAudioAddr
                m_UDPAudio.AudioPort = CInt(Val(txtAudioPort.Text))
                m_UDPAudio.AudioAddr = txtAudioAddr.Text
                ' With a single auto channel and the unicast box checked, audio goes straight to
                ' that device's IP. When GetUnicastAudioIP returns empty, the multicast address
                ' stays.
                If ((sGroupID = AUTO_GROUP_ID) AndAlso (chkUnicastAudio.Checked)) Then
                    sUnicastIP = GetUnicastAudioIP()
                    If (String.IsNullOrWhiteSpace(sUnicastIP) = False) Then m_UDPAudio.AudioAddr = sUnicastIP
                End If
                '
                If (bAltAudioAddr = True) Then
                    oScopeItem = CType(cboScope.SelectedItem, VoipDataAccess.DataItems.dbScopeItem)
                    m_UDPAudio.ControlPort = oScopeItem.Port2
                    m_UDPAudio.ControlAddr = oScopeItem.Address2
                    '
                Else
                    m_UDPAudio.ControlPort = CInt(Val(txtControlPort.Text))
                    m_UDPAudio.ControlAddr = txtControlAddr.Text
                End If
                m_UDPAudio.LocalIP = clsNetInterface.GetLocalIPAddress()
                '
                oSettings.AudioProcess = If(m_HasConverter, chkProcessAudio.Checked, False)
                ' ItemVal is the numeric priority from 0 to 99 built by FillPriorityList.
                oSettings.Priority = CType(cboPriority.SelectedItem, clsItemForList).ItemVal
                '
                oSettings.PageMode = VoipComm.CommEnums.VoipPageModes.PageSingle
                If (cboMode.SelectedIndex >= 0) Then oSettings.PageMode = CType(CType(cboMode.SelectedItem, clsItemForList).ItemVal, VoipComm.CommEnums.VoipPageModes)
                If (oSettings.PageMode = VoipComm.CommEnums.VoipPageModes.PageRepeat) Then
                    ' The interval is used only by repeat pages. SetupForm limits the picker to
                    ' values from 1 to 300.
                    oSettings.RepeatInterval = dpInterval.Duration
                End If
                ' A channel code is used only for an auto page whose file ends in ".g722"; every
                ' other combination turns it off.
                If (ChannelCodeAllowed(sGroupID, oSettings.AudioFileName) = True) Then
                    oSettings.UseChannelCode = True
                Else
                    oSettings.UseChannelCode = False 'This switches encryption codes for devices that support them
                End If
                ' An auto-group key is sent but not remembered, so m_LastEncryptKey keeps the last
                ' key chosen for a real group.
                If ((EncryptKeyComboAllowed(sGroupID) = True) AndAlso (cboEncryptKey.SelectedItem IsNot Nothing)) Then
                    oSettings.EncryptKey = CType(cboEncryptKey.SelectedItem, clsItemForStrList).ItemVal
                    If (sGroupID <> AUTO_GROUP_ID) Then bSaveEncryptKey = True
                End If
                '$ Do we have a text message to handle
                If ((TextPageAllowed(bAltAudioAddr, sGroupID) = True) AndAlso (chkTextMsg.Checked = True)) Then
                    sTextMsg = txtTextMsg.Text
                    Dim oArea As New VoipComm.TextPageArea
                    oArea.AreaText = sTextMsg
                    oSettings.TextSettings.StopFlag = VoipComm.CommEnums.TextPageStopFlags.StopNow
                    oSettings.TextSettings.Layout = VoipComm.CommEnums.TextPageLayouts.OneFull
                    oSettings.TextSettings.AreaValues.Add(oArea)
                End If
                ' Takes a snapshot of the auto channels under the lock. Channels that arrive after
                ' this point join the running page through AddAutoChannel, and an empty set sends
                ' a page with no items.
                If (sGroupID = AUTO_GROUP_ID) Then
                    Dim iter As Dictionary(Of String, clsAutoChannel).Enumerator
                    SyncLock m_AutoLock
                        If (m_AutoChannels.Count > 0) Then
                            iter = m_AutoChannels.GetEnumerator()
                            While iter.MoveNext()
                                oAutoChannel = iter.Current.Value
                                oItem = New VoipComm.VoipAudioItem
                                oItem.AudioType = VoipComm.CommEnums.AudioPageTypes.Channel
                                oItem.MacNum = oAutoChannel.MacNum
                                oItem.Channel = oAutoChannel.Channel 'to identify it
                                oItem.IPAddr = oAutoChannel.IPAddr
                                oItem.DialCode = oAutoChannel.DialCode
                                oItem.EncryptKey = oAutoChannel.EncryptKey
                                oItem.AllowPage = True 'New items are active
                                oSettings.AudioItemList.Add(oItem)
                            End While
                        End If
                    End SyncLock
                Else 'Do group paging item
                    ' A normal group page carries one Group item, whose DialCode is the group ID
                    ' and whose key is the one chosen in the combo.
                    oItem = New VoipComm.VoipAudioItem
                    oItem.AudioType = VoipComm.CommEnums.AudioPageTypes.Group
                    oItem.DialCode = sGroupID
                    oItem.EncryptKey = oSettings.EncryptKey
                    oItem.AllowPage = True 'New items are active
                    oSettings.AudioItemList.Add(oItem)
                End If
                m_Deleg = AddressOf m_UDPAudio.SendVoipPage
                '
                res = m_Deleg.BeginInvoke(oSettings, FileCode, sResultMsg, AddressOf Me.PageComplete, Nothing)
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            End Try
            '
            If (res Is Nothing) Then
                Call SetPageNotActive(False, VoipComm.clsUDPAudio.FileCodes.Unknown, "")
            Else
                ' The settings are saved only after the page has started. The auto pseudo-group is
                ' not saved as the last group because it exists only when the caller allows it.
                If ((Len(sGroupID) > 0) And (sGroupID <> AUTO_GROUP_ID)) Then
                    SaveStringToReg(REG_KEY_SAMPLE_GROUP, sGroupID)
                End If
                If (Len(oSettings.AudioFileName) > 0) Then
                    SaveBoolToReg(REG_KEY_SAMPLE_SEND_AUDIO, True)
                Else
                    SaveBoolToReg(REG_KEY_SAMPLE_SEND_AUDIO, False)
                End If
                If (Len(sTextMsg) > 0) Then
                    SaveBoolToReg(REG_KEY_SAMPLE_SEND_TEXT, True)
                    SaveStringToReg(REG_KEY_SAMPLE_TEXT_MSG, sTextMsg)
                Else
                    SaveBoolToReg(REG_KEY_SAMPLE_SEND_TEXT, False)
                End If
                ' The mode is stored as its integer, so Repeat is stored as "1". FillModeList
                ' reads it back with SelectComboByValue.
                SaveStringToReg(REG_KEY_SAMPLE_PAGE_MODE, CStr(CInt(oSettings.PageMode)))
                If (oSettings.PageMode = VoipComm.CommEnums.VoipPageModes.PageRepeat) Then
                    SaveStringToReg(REG_KEY_SAMPLE_REPEAT_INTERVAL, CStr(oSettings.RepeatInterval))
                End If
                If (bSaveEncryptKey = True) Then m_LastEncryptKey = oSettings.EncryptKey
            End If
            '
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub cmdStopPage_Click(sender As Object, e As EventArgs) Handles cmdStopPage.Click
        Try
            ' This only requests the stop. The buttons return to idle when PageComplete runs after
            ' SendVoipPage ends.
            Call StopPagingOnForm()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub cboGroup_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboGroup.SelectedIndexChanged
        Try
            ' FillGroupList sets m_IgnoreClicks while it refills the list, and then sets the final
            ' selection after clearing it, so that selection still runs the setup.
            If (m_IgnoreClicks = True) Then Exit Sub
            Call SetupForSelectedGroup()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub cboMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMode.SelectedIndexChanged
        Dim iPageMode As VoipComm.CommEnums.VoipPageModes = VoipComm.CommEnums.VoipPageModes.PageSingle
        Try
            ' The interval controls are visible only for Repeat. With no selection, the mode falls
            ' back to Single, which hides them.
            If (cboMode.SelectedIndex >= 0) Then iPageMode = CType(CType(cboMode.SelectedItem, clsItemForList).ItemVal, VoipComm.CommEnums.VoipPageModes)
            If (iPageMode = VoipComm.CommEnums.VoipPageModes.PageRepeat) Then
                lblInterval.Visible = True
                dpInterval.Visible = True
            Else
                lblInterval.Visible = False
                dpInterval.Visible = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub cboPriority_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboPriority.SelectedIndexChanged
        Dim iVal As Integer
        Dim sVolume As String = ""
        Try
            If (cboPriority.SelectedItem IsNot Nothing) Then
                ' ItemTag holds the volume offset stored by FillPriorityList. An offset of 3 shows
                ' "( +3 Volume )", -2 shows "( -2 Volume )", and 0 leaves the label blank.
                iVal = CInt(Val(CType(cboPriority.SelectedItem, clsItemForList).ItemTag))
                If (iVal <> 0) Then
                    If (iVal > 0) Then
                        sVolume = "( +" & iVal & " Volume )"
                    Else
                        sVolume = "( " & iVal & " Volume )"
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' Written in Finally, so a failed lookup clears any stale volume text.
            lblVolume.Text = sVolume
        End Try
    End Sub
    '
    Private Sub cboScope_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboScope.SelectedIndexChanged
        Try
            ' The address boxes are refreshed from the new scope first, then the group list is
            ' refiltered to the groups belonging to that scope.
            If (m_IgnoreClicks = True) Then Exit Sub
            '
            Call SetAddressForScope()
            Call FillGroupList()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub chkAudioFile_CheckedChanged(sender As Object, e As EventArgs) Handles chkAudioFile.CheckedChanged
        Try
            Call SetAudioFileState()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub chkTextMsg_CheckedChanged(sender As Object, e As EventArgs) Handles chkTextMsg.CheckedChanged
        Try
            Call SetTextMsgState()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub pb1_Click(sender As Object, e As EventArgs) Handles pb1.Click
        Try
            ' Records whether the user collapsed the form, so the end of a page does not undo the
            ' user's choice.
            If (m_IsCollapsed = True) Then
                Call SetupCollapsed(False)
                m_UserCollapsed = False
            Else
                Call SetupCollapsed(True)
                m_UserCollapsed = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub AddressBoxKeyPress(ByVal eventSender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtControlAddr.KeyPress, txtAudioAddr.KeyPress
        Try
            ' A KeyAscii of zero after the call marks the character as rejected, and e.Handled
            ' keeps it out of the address box. Any exception also discards the key.
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Call Allow_IPDigits_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            e.Handled = True
        End Try
    End Sub
    '
    Private Sub NumBoxKeyPress(ByVal eventSender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtControlPort.KeyPress, txtAudioPort.KeyPress
        Try
            ' Same scheme as the address boxes, using the digits-only filter for the port boxes.
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Call Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            e.Handled = True
        End Try
    End Sub
    '
    '***************************************** Progress Control *********************************************************************
    '
    Private Sub tbProgress_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles tbProgress.MouseClick
        'NOTE: tbProgress is disabled if we are not currently paging a file
        Dim iSeconds As Integer
        Dim iTotalSecs As Integer
        Dim iScale As Integer
        Dim iRange As Integer
        Dim iSelPt As Integer
        Try
            ' Returns during a drag, because MouseUp handles that seek, and when no page is
            ' running or a stop is pending.
            If ((m_ProgressScrolling = True) OrElse (m_ArePaging = False) Or (m_Stopping = True)) Then Exit Sub
            iTotalSecs = tbProgress.Maximum - tbProgress.Minimum
            ' Thirteen pixels at 100% scale, adjusted by the current DPI factor, is taken as the
            ' thumb margin at each end of the track.
            iScale = m_Scaler.ScaleWidthByCurrent(13)
            iRange = tbProgress.Width - (2 * iScale) '<-- iScale to account for thumb width
            ' Maps the click's x position to seconds within the usable track. For example, width
            ' 300 and margin 13 give a range of 274. A click at X 150 gives 137, which is half of
            ' 274, so 60 seconds on a 0 to 120 track.
            iSelPt = e.X - iScale
            iSelPt = Math.Max(iSelPt, 0)
            iSelPt = Math.Min(iSelPt, iRange)
            ' Convert.ToInt32 rounds the fractional position to the nearest whole second, with
            ' halves going to the even number.
            iSeconds = Convert.ToInt32((iSelPt / iRange) * iTotalSecs)
            '
            iSeconds = Math.Max(iSeconds, tbProgress.Minimum)
            iSeconds = Math.Min(iSeconds, tbProgress.Maximum)
            ' Checks the paging state again before seeking, since the page may have ended while
            ' the position was worked out.
            If ((iSeconds >= tbProgress.Minimum) And (iSeconds <= tbProgress.Maximum) AndAlso
                (m_ArePaging = True) And (m_Stopping = False)) Then
                m_UDPAudio.SetSeekPosition(iSeconds)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    Private Sub tbProgress_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles tbProgress.MouseDown
        Try
            ' Marks the start of a press so that progress events stop moving the thumb until
            ' MouseUp.
            m_ProgressMouseDown = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    Private Sub tbProgress_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles tbProgress.MouseUp
        'NOTE: tbProgress is disabled if we are not currently paging a file
        Try
            ' Seeks to the thumb's final Value only after a real drag. Both flags are cleared in
            ' Finally so progress updates resume even if the seek throws.
            If ((m_ProgressMouseDown = True) AndAlso (m_ProgressScrolling = True) AndAlso
                (m_ArePaging = True) And (m_Stopping = False)) Then
                m_UDPAudio.SetSeekPosition(tbProgress.Value)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            m_ProgressMouseDown = False
            m_ProgressScrolling = False
        End Try
    End Sub
    Private Sub tbProgress_Scroll(sender As Object, e As System.EventArgs) Handles tbProgress.Scroll
        Try
            ' Shows the dragged position live, because HandlePageProgress is not updating the
            ' label during the drag.
            m_ProgressScrolling = True
            lblPosition.Text = GetTimeString(tbProgress.Value)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    '=============================================================================================================================
    Private Sub HandlePageStarted(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The audio object can raise these events from its own thread. SetStatusMsg marshals
            ' the update, and the guard drops events that arrive after a stop or after the page
            ' has finished.
            If ((m_ArePaging = False) OrElse (m_Stopping = True)) Then Exit Sub
            Call SetStatusMsg("Page in progress...", WORK_COLOR)
        Catch
        End Try
    End Sub
    '
    Private Sub HandlePageStopped(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Clears the "in progress" text when the audio object reports that the current pass
            ' has stopped.
            If ((m_ArePaging = False) OrElse (m_Stopping = True)) Then Exit Sub
            Call SetStatusMsg("", WORK_COLOR)
        Catch
        End Try
    End Sub
    '
    Private Sub HandleRepeatStatus(ByVal sender As Object, ByVal e As VoipComm.PageRepeatArgs)
        Try
            If ((m_ArePaging = False) OrElse (m_Stopping = True)) Then Exit Sub
            ' Shows the countdown until the next pass of a repeat page, formatted by the event's
            ' CountdownString.
            Dim sMsg As String = String.Format("Page will repeat in {0}", e.CountdownString)
            Call SetStatusMsg(sMsg, WORK_COLOR)
        Catch
        End Try
    End Sub
    '
    Private Sub HandlePageProgress(ByVal sender As Object, ByVal e As VoipComm.PageProgressArgs)
        Try
            ' Skips updates while the user holds or drags the thumb, so the drag is not
            ' overridden.
            If ((m_ArePaging = False) OrElse (m_Stopping = True) OrElse (m_ProgressMouseDown = True) OrElse (m_ProgressScrolling = True)) Then Exit Sub
            Call SetPageProgress(e)
        Catch
        End Try
    End Sub
    'Auto Page
    Public Sub AddAutoChannel(ByVal MacNum As String, ByVal Channel As Integer, ByVal IPAddr As String, ByVal DialCode As String)
        ' Public entry point for external code reporting a channel, from any thread. The whole
        ' method runs under m_AutoLock, so the dictionary and the live page change together.
        Dim sKey As String
        Dim bAddItem As Boolean
        Dim sEncryptKey As String = ""
        Try
            SyncLock m_AutoLock
                If (m_FormClosing = True) Then Exit Sub
                ' The lock is re-entrant for the same thread, so the nested SyncLock in
                ' InitAutoChannels does not block. That call also loads the active keys.
                If (m_AutoChannels Is Nothing) Then InitAutoChannels()
                sKey = BuildItemKey(MacNum, Channel)
                ' Rejects channels without a key, which happens with an empty MacNum or a negative
                ' channel. It also rejects an empty IP and a key already in the set, so a repeated
                ' report is ignored.
                If ((Len(sKey) > 0) And (Len(IPAddr) > 0) AndAlso (m_AutoChannels.ContainsKey(sKey) = False)) Then
                    bAddItem = True
                    ' In single-channel mode only the first channel reported is kept. Later ones
                    ' are dropped, not swapped in.
                    If ((m_SingleAutoChannel = True) AndAlso (m_AutoChannels.Count > 0)) Then
                        bAddItem = False
                    End If
                    If (bAddItem = True) Then
                        Dim oAuto As New clsAutoChannel
                        Dim oItem As VoipComm.VoipAudioItem
                        oAuto.MacNum = MacNum
                        oAuto.Channel = Channel
                        oAuto.IPAddr = IPAddr
                        If (String.IsNullOrWhiteSpace(DialCode) = False) Then oAuto.DialCode = DialCode
                        ' Takes the device's active key, or an empty string when the device has
                        ' none.
                        If ((m_ActiveKeys IsNot Nothing) AndAlso (m_ActiveKeys.ContainsKey(MacNum) = True)) Then sEncryptKey = m_ActiveKeys(MacNum)
                        oAuto.EncryptKey = sEncryptKey
                        m_AutoChannels.Add(sKey, oAuto)
                        ' Sends the new channel into a running auto page at once, so it does not
                        ' wait for the next page.
                        If ((m_ArePaging = True) AndAlso (m_ActiveGroupID = AUTO_GROUP_ID)) Then
                            oItem = New VoipComm.VoipAudioItem
                            oItem.AudioType = VoipComm.CommEnums.AudioPageTypes.Channel
                            oItem.MacNum = MacNum
                            oItem.Channel = Channel
                            oItem.IPAddr = IPAddr
                            oItem.DialCode = oAuto.DialCode
                            oItem.EncryptKey = oAuto.EncryptKey
                            oItem.AllowPage = True
                            m_UDPAudio.AddItemToPage(oItem)
                        End If
                    End If
                End If
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Function AllowUnicastAudio() As Boolean
        ' True only in single-channel auto mode while exactly one channel is held. Both
        ' GetUnicastAudioIP and SetupForm depend on this.
        Dim bResult As Boolean = False
        Try
            If ((m_AllowAutoGroup = True) AndAlso (m_SingleAutoChannel = True)) Then
                SyncLock m_AutoLock
                    If ((m_AutoChannels IsNot Nothing) AndAlso (m_AutoChannels.Count = 1)) Then
                        bResult = True
                    End If
                End SyncLock
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return bResult
    End Function
    '
    Private Function BuildItemKey(ByVal MacNum As String, ByVal Channel As Integer) As String 'Used for AutoChannels
        ' Builds the key in the form "MacNum,Channel"; for example "ABC" and 2 give "ABC,2". An
        ' empty MacNum or a negative channel returns an empty string, which callers treat as a
        ' rejected channel.
        Dim sKey As String = ""
        Try
            If ((Len(MacNum) > 0) And (Channel >= 0)) Then
                sKey = MacNum & "," & Channel
            End If
            Return sKey
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return ""
        End Try
    End Function
    '
    Private Function ChannelCodeAllowed(ByVal GroupID As String, ByVal AudioFileName As String) As Boolean
        ' True only for the auto group with a file whose trimmed, lower-cased name ends in
        ' ".g722". For example, " Chime.G722 " qualifies, and a .wav file or any database group
        ' does not.
        Dim bResult As Boolean
        Try
            If ((GroupID = AUTO_GROUP_ID) AndAlso (String.IsNullOrWhiteSpace(AudioFileName) = False)) Then
                AudioFileName = Trim(AudioFileName).ToLower
                If (AudioFileName.EndsWith(".g722") = True) Then bResult = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return bResult
    End Function
    '
    Private Sub CreateAudioControl()
        ' The cached keys are passed to the audio object's constructor. The four event handlers
        ' are attached here and detached in DestroyAudioControl.
        Dim oKeys As List(Of String) = Nothing
        Try
            dbAccess.EncryptCache_GetAllKeys(oKeys)
            m_UDPAudio = New VoipComm.clsUDPAudio(oKeys)
            AddHandler m_UDPAudio.PageStarted, AddressOf HandlePageStarted
            AddHandler m_UDPAudio.PageStopped, AddressOf HandlePageStopped
            AddHandler m_UDPAudio.PageProgress, AddressOf HandlePageProgress
            AddHandler m_UDPAudio.RepeatStatus, AddressOf HandleRepeatStatus
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub DestroyAudioControl()
        ' The handlers are removed before Dispose, so no more events reach a closing form.
        Try
            RemoveHandler m_UDPAudio.PageStarted, AddressOf HandlePageStarted
            RemoveHandler m_UDPAudio.PageStopped, AddressOf HandlePageStopped
            RemoveHandler m_UDPAudio.PageProgress, AddressOf HandlePageProgress
            RemoveHandler m_UDPAudio.RepeatStatus, AddressOf HandleRepeatStatus
            m_UDPAudio.Dispose()
            m_UDPAudio = Nothing
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Function EncryptKeyComboAllowed(ByVal GroupID As String) As Boolean
        ' Needs loaded keys and a non-empty combo. For the auto group it also needs single-channel
        ' mode; any other group passes once keys exist.
        Dim bResult As Boolean
        Try
            If ((m_HasEncryptKeys = True) AndAlso (cboEncryptKey.Items.Count > 0)) Then
                If (GroupID = AUTO_GROUP_ID) Then
                    If ((m_AllowAutoGroup = True) AndAlso (m_SingleAutoChannel = True)) Then
                        bResult = True
                    End If
                Else
                    bResult = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return bResult
    End Function
    '
    Private Function FillEncryptionList() As Boolean
        ' Builds the key combo in one of two ways. In single-channel auto mode it lists only the
        ' device's active key. Otherwise it lists "None", then the cached keys merged with the
        ' keys active on devices, each counted by how many devices use it. The return value
        ' reports database success, while m_HasEncryptKeys reports whether any key was listed.
        Dim bResult As Boolean = False
        Dim bSuccess As Boolean
        Dim iMax As Integer = 0
        Dim bPrevFound As Boolean = False
        Dim bDefaultFound As Boolean = False
        Dim bUseAutoChannel As Boolean
        Dim iAdded As Integer = 0
        Dim oKeysRefs As Dictionary(Of String, String) = Nothing '$"{MacNum}", $"{EncryptKey}"
        '
        Try
            bSuccess = True
            ' Here bDefaultFound means "insert None". It stays true unless a single device key is
            ' added.
            bDefaultFound = True
            ' Single-channel auto mode clears this below, so the cached keys are never listed for
            ' it.
            bUseAutoChannel = True
            iAdded = 0
            '
            m_HasEncryptKeys = False
            cboEncryptKey.BeginUpdate()
            cboEncryptKey.Items.Clear()
            If ((m_AllowAutoGroup = True) AndAlso (m_SingleAutoChannel = True)) Then
                bUseAutoChannel = False
                If (String.IsNullOrWhiteSpace(m_SingleAutoMacNum) = False) Then
                    Dim sKey As String = dbAccess.EncryptComms_GetActiveKey(m_SingleAutoMacNum)
                    If (String.IsNullOrWhiteSpace(sKey) = False) Then
                        Dim sHex As String = VoipComm.VoipEncryptor.GetGroupHexFromKey(sKey)
                        If (String.IsNullOrWhiteSpace(sHex) = True) Then
                            ' A key with no group hex is reported as a failure, and only "None" is
                            ' offered.
                            bSuccess = False
                        Else
                            Dim index As Integer = cboEncryptKey.Items.Add(New clsItemForStrList(sKey, sHex))
                            iAdded = index
                            bResult = True
                            bDefaultFound = False
                        End If
                    End If
                End If
            End If
            If (bDefaultFound = True) Then 'Use None as the Default
                ' Inserting at index 0 shifts nothing, because in single-channel mode "None" is
                ' added only when no device key was.
                cboEncryptKey.Items.Insert(0, New clsItemForStrList("", "None"))
                ' An empty last key means the user last chose "None". It is selected, and
                ' bPrevFound stops the usage count from overriding it.
                If (m_LastEncryptKey = "") Then
                    bPrevFound = True
                    iAdded = 0 'Force Default
                End If
            End If
            'Add the rest of the keys
            If (bUseAutoChannel = True) Then
                '
                Dim oKeys As List(Of VoipDataAccess.DataItems.dbEncryptCache) = Nothing
                If (dbAccess.EncryptCache_GetAll(oKeys) = False) Then
                    bSuccess = False
                End If
                ' A failed read still leaves an empty list, so the device keys can be merged
                ' below.
                If (oKeys Is Nothing) Then oKeys = New List(Of VoipDataAccess.DataItems.dbEncryptCache)
                Dim oRefs As New Dictionary(Of String, VoipDataAccess.DataItems.dbEncryptCache)
                Dim sCode As String
                ' Indexes the cache by key string. When the cache holds duplicates, the first
                ' record receives the usage counts.
                For Each oKey As VoipDataAccess.DataItems.dbEncryptCache In oKeys
                    sCode = oKey.EncryptKey
                    If (oRefs.ContainsKey(sCode) = False) Then Call oRefs.Add(sCode, oKey)
                Next
                '
                If (dbAccess.EncryptComms_GetActiveKeys(True, oKeysRefs) = False) Then
                    bSuccess = False
                ElseIf ((oKeysRefs IsNot Nothing) AndAlso (oKeysRefs.Count > 0)) Then
                    For Each sKey As String In oKeysRefs.Values
                        Dim oRef As VoipDataAccess.DataItems.dbEncryptCache = Nothing
                        If (oRefs.TryGetValue(sKey, oRef) = True) Then
                            oRef.NumUsed += 1
                        Else
                            Dim sHex As String = VoipComm.VoipEncryptor.GetGroupHexFromKey(sKey)
                            If (String.IsNullOrWhiteSpace(sHex) = False) Then
                                Dim oKeyRec As New VoipDataAccess.DataItems.dbEncryptCache
                                oKeyRec.EncryptKey = sKey
                                oKeyRec.EncryptGroup = sHex
                                oKeyRec.NumUsed = 1
                                oKeys.Add(oKeyRec)
                                oRefs.Add(sKey, oKeyRec)
                            End If
                        End If
                    Next
                End If
                ' Selection rule: the remembered key wins, otherwise the highest NumUsed. The
                ' comparison is strict, so a tie keeps the earlier entry. Counts 2, 5, 5 select
                ' the first 5, and all zeros leave "None" at index 0.
                For Each oKeyRec As VoipDataAccess.DataItems.dbEncryptCache In oKeys
                    Dim index As Integer = cboEncryptKey.Items.Add(New clsItemForStrList(oKeyRec.EncryptKey, oKeyRec.EncryptGroup))
                    bResult = True
                    If (m_LastEncryptKey = oKeyRec.EncryptKey) Then
                        bPrevFound = True
                        iAdded = index
                    ElseIf ((bPrevFound = False) AndAlso (oKeyRec.NumUsed > iMax)) Then
                        iMax = oKeyRec.NumUsed
                        iAdded = index
                    End If
                Next
            End If
            'Return all is good
        Catch ex As Exception
            bSuccess = False
            Trace.WriteLine(ex.ToString())
        Finally
            ' Done in Finally, so that after an exception the combo still ends its update and gets
            ' a valid selection. The index check covers an empty combo.
            cboEncryptKey.EndUpdate()
            m_HasEncryptKeys = bResult
            If ((iAdded >= 0) And (iAdded < cboEncryptKey.Items.Count)) Then
                cboEncryptKey.SelectedIndex = iAdded
            End If
        End Try
        Return bSuccess
    End Function
    '
    Private Function FillFileBox() As Boolean
        ' Shows the file saved in the registry, falling back to the default file. When the saved
        ' file is gone and differs from the default, the default is used if it exists; otherwise
        ' the box stays empty.
        Dim sFileName As String
        Try
            txtAudioFile.Text = ""
            sFileName = GetStringFromReg(REG_KEY_SAMPLE_FILE, m_DefaultFile)
            If (Len(sFileName) > 0) Then
                If (File.Exists(sFileName)) Then txtAudioFile.Text = sFileName
            End If
            If (Len(txtAudioFile.Text) = 0) Then
                If (UCase(sFileName) <> UCase(m_DefaultFile)) Then
                    If (File.Exists(m_DefaultFile)) Then txtAudioFile.Text = m_DefaultFile
                End If
            End If
            If (Len(txtAudioFile.Text) > 0) Then
                ' Moves the caret to the end so the file name, not the start of the path, is
                ' visible.
                txtAudioFile.SelectionStart = Len(txtAudioFile.Text)
                txtAudioFile.ScrollToCaret()
            End If
            '
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function
    '
    Private Function FillGroupList() As Boolean
        ' Lists the groups of the selected scope. The scope ID is 0, the Local entry, when none is
        ' selected. The AUTO pseudo-group has ScopeID 0, so it appears only under Local.
        Dim bResult As Boolean
        Dim bSuccess As Boolean
        Dim iScopeID As Integer
        Dim sDefGroupID As String
        Dim iDefault As Integer
        Dim oItem As VoipDataAccess.DataItems.dbGroup = Nothing
        '
        Try
            bSuccess = True
            ' Mutes cboGroup_SelectedIndexChanged while the list is cleared and refilled.
            m_IgnoreClicks = True
            sDefGroupID = ""
            iDefault = -1
            If (cboScope.SelectedItem Is Nothing) Then
                iScopeID = 0
            Else
                iScopeID = CType(cboScope.SelectedItem, VoipDataAccess.DataItems.dbScopeItem).ScopeID
            End If
            ' When the auto group is allowed it is the default. Otherwise the group last used for
            ' a page, read from the registry, is the default.
            If (m_AllowAutoGroup = True) Then
                sDefGroupID = AUTO_GROUP_ID
            Else
                sDefGroupID = GetStringFromReg(REG_KEY_SAMPLE_GROUP, "")
            End If
            '
            cboGroup.BeginUpdate()
            cboGroup.Items.Clear()
            For Each oItem In m_GroupRecs
                If (oItem.ScopeID = iScopeID) Then
                    cboGroup.Items.Add(oItem)
                    If (oItem.GroupID = sDefGroupID) Then
                        iDefault = cboGroup.Items.Count - 1
                    End If
                End If
            Next
            cboGroup.EndUpdate()
            bResult = bSuccess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            bResult = False
        Finally
            cboGroup.EndUpdate()
            ' Unmuted before the selection is set, so that the selection runs
            ' SetupForSelectedGroup.
            m_IgnoreClicks = False
            Try
                If (cboGroup.Items.Count > 0) Then
                    cboGroup.SelectedIndex = If((iDefault >= 0), iDefault, 0)
                Else
                    ' With an empty list no selection event can fire, so the group-dependent
                    ' controls are set up directly.
                    Call SetupForSelectedGroup()
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            End Try
        End Try
        Return bResult
    End Function
    '
    Private Function FillModeList() As Boolean
        Dim iVal As Integer
        Try
            cboMode.Items.Clear()
            ' The item values 0, 1 and 2 are cast to VoipPageModes when a page starts, so they
            ' must keep that order.
            cboMode.Items.Add(New clsItemForList(0, "Single"))
            cboMode.Items.Add(New clsItemForList(1, "Repeat"))
            cboMode.Items.Add(New clsItemForList(2, "Continuous"))
            iVal = CInt(Val(GetStringFromReg(REG_KEY_SAMPLE_PAGE_MODE, CStr(REG_DEF_SAMPLE_PAGE_MODE))))
            ' A saved mode that no longer matches an item falls back to the first item, Single.
            If (SelectComboByValue(cboMode, iVal) = False) Then
                cboMode.SelectedIndex = 0
            End If
            '
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function
    '
    Private Function FillPriorityList() As Boolean
        Dim bResult As Boolean
        Dim iPri As Integer
        Dim bSuccess As Boolean
        Dim iOffsets As Integer
        Dim iCount As Integer
        Dim aryOffsets(,) As Integer = Nothing
        '
        Try
            bSuccess = True
            cboPriority.Items.Clear()
            iPri = 0
            ' Builds 100 entries, priorities 0 to 99. Only 10, 20, 30, 40 and 50 look up a volume
            ' offset.
            Do
                iCount = 0
                iOffsets = 0
                aryOffsets = Nothing
                If ((iPri = 10) Or (iPri = 20) Or (iPri = 30) Or (iPri = 40) Or (iPri = 50)) Then
                    If (dbAccess.VolumeOffsets_GetInfo(iPri, aryOffsets, iCount) = False) Then
                        bSuccess = False
                    ElseIf ((iCount = 1) And (aryOffsets IsNot Nothing)) Then
                        iOffsets = aryOffsets(0, 0)
                    End If
                End If
                ' The third argument carries the volume offset that
                ' cboPriority_SelectedIndexChanged shows.
                cboPriority.Items.Add(New clsItemForList(iPri, CStr(iPri), iOffsets))
                iPri = iPri + 1
            Loop While (iPri <= 99)
            cboPriority.SelectedIndex = 0
            bResult = bSuccess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            bResult = False
        End Try
        Return bResult
    End Function
    '
    Private Function GetTimeString(ByVal TotalSecs As Integer) As String
        Dim sTime As String = ""
        Dim iHours As Integer
        Dim iMins As Integer
        Dim iSecs As Integer
        Dim sHours As String
        Dim sMins As String
        Dim sSecs As String
        Try
            ' Negative input is clamped to 0, which gives "00:00".
            TotalSecs = Math.Max(0, TotalSecs)
            ' Splits the seconds into hours, minutes and seconds. For example, 3725 gives
            ' "1:02:05", and 125 gives "02:05" because the hour part is left out when it is zero.
            Dim iRemSecs As Integer = TotalSecs Mod 3600
            iHours = TotalSecs \ 3600
            iMins = iRemSecs \ 60
            iSecs = iRemSecs Mod 60
            sMins = iMins.ToString("D2")
            sSecs = iSecs.ToString("D2")
            If (iHours > 0) Then
                sHours = iHours.ToString()
                sTime = String.Format("{0}:{1}:{2}", sHours, sMins, sSecs)
            Else
                sTime = String.Format("{0}:{1}", sMins, sSecs)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return sTime
    End Function
    '
    Private Function GetAudioGroups() As Boolean
        ' Rebuilds m_GroupRecs, placing the AUTO pseudo-group first when allowed. In
        ' single-channel auto mode the database groups are skipped, so the pseudo-group is the
        ' only choice.
        Dim bResult As Boolean
        Dim bSuccess As Boolean
        Dim bSingleAuto As Boolean
        Dim oItem As VoipDataAccess.DataItems.dbGroup = Nothing
        Dim oRecs As List(Of VoipDataAccess.DataItems.dbGroup) = Nothing
        '
        Try
            bSuccess = True
            bSingleAuto = False
            m_GroupRecs = New List(Of VoipDataAccess.DataItems.dbGroup)
            If (m_AllowAutoGroup = True) Then
                oItem = New VoipDataAccess.DataItems.dbGroup
                oItem.MacNum = "00-00-00-00-00-00"
                oItem.GroupID = AUTO_GROUP_ID
                oItem.ScopeID = 0
                If (m_SingleAutoChannel = True) Then
                    bSingleAuto = True
                    oItem.GroupName = "Single Channel Only"
                Else
                    oItem.GroupName = "Real-Time Grouping"
                End If
                ' Priority 0 is what cboPriority moves to when UseGroupPriority is on and the auto
                ' group is chosen.
                oItem.Priority = 0
                m_GroupRecs.Add(oItem)
            End If
            If (bSingleAuto = False) Then
                If (dbAccess.Groups_GetAllAvail(oRecs, True, True, True) = False) Then
                    bSuccess = False
                ElseIf (oRecs.Count > 0) Then
                    For Each oItem In oRecs
                        m_GroupRecs.Add(oItem)
                    Next
                End If
            End If
            bResult = bSuccess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            bResult = False
        End Try
        Return bResult
    End Function
    '
    Private Function GetUnicastAudioIP() As String
        Dim sResult As String = String.Empty
        Dim sIPAddr As String
        Dim oAutoChannel As clsAutoChannel
        Try
            SyncLock m_AutoLock
                ' Calls AllowUnicastAudio while the lock is held. That method takes the same lock
                ' again, which is fine because the lock is re-entrant.
                If ((AllowUnicastAudio() = True) AndAlso (m_AutoChannels IsNot Nothing)) Then
                    If (m_AutoChannels.Count = 1) Then
                        oAutoChannel = m_AutoChannels.Values.First()
                        If (oAutoChannel IsNot Nothing) Then
                            sIPAddr = oAutoChannel.IPAddr
                            If ((sIPAddr <> "0.0.0.0") AndAlso (ValidIPSyntax(sIPAddr) = True)) Then
                                sResult = sIPAddr
                            End If
                        End If
                    End If
                End If
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return sResult
    End Function
    '
    Public Sub InitAutoChannels()
        ' Public so a caller can reset the channel set, for example before reporting a new set of
        ' channels. The active keys are loaded only once per form, so later calls do not refresh
        ' them.
        Try
            SyncLock m_AutoLock
                If (m_AutoChannels Is Nothing) Then
                    m_AutoChannels = New Dictionary(Of String, clsAutoChannel)
                Else
                    m_AutoChannels.Clear()
                End If
                If (m_ActiveKeys Is Nothing) Then Call dbAccess.EncryptComms_GetActiveKeys(m_ActiveKeys)
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub PageComplete(ByVal ar As IAsyncResult)
        ' Runs on the worker thread as the BeginInvoke callback, so any UI work must go through
        ' the marshalling methods.
        Dim sAudioFileName As String = ""
        Dim sResultMsg As String = ""
        Dim bResult As Boolean = False
        Dim FileCode As VoipComm.clsUDPAudio.FileCodes = VoipComm.clsUDPAudio.FileCodes.Unknown
        Dim oSettings As VoipComm.VoipPageSettings = Nothing
        Try
            Try
                ' EndInvoke returns the result and the ByRef outputs: the settings, file code and
                ' message. It rethrows any exception from SendVoipPage, and the inner Catch keeps
                ' that from skipping the Finally.
                bResult = Me.m_Deleg.EndInvoke(oSettings, FileCode, sResultMsg, ar)
                sAudioFileName = oSettings.AudioFileName
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            End Try
            ' The file is remembered only when the audio object reports that it loaded, so
            ' FillFileBox does not offer a file that failed.
            If ((FileCode = VoipComm.clsUDPAudio.FileCodes.FileLoaded) AndAlso (Len(sAudioFileName) > 0)) Then
                SaveStringToReg(REG_KEY_SAMPLE_FILE, sAudioFileName)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' Always returns the UI to idle, even when EndInvoke failed. In that case bResult
            ' stays False and the status shows the generic error.
            Call SetPageNotActive(bResult, FileCode, sResultMsg)
        End Try
    End Sub
    '
    Public Sub RemoveAutoChannel(ByVal MacNum As String, ByVal Channel As Integer)
        ' The mirror of AddAutoChannel. The audio item is built from the stored record, so the
        ' running page receives the same IP, dial code and key that were used to add the channel.
        Try
            Dim sKey As String
            SyncLock m_AutoLock
                If (m_FormClosing = True) Then Exit Sub
                sKey = BuildItemKey(MacNum, Channel)
                If ((Len(sKey) > 0) AndAlso (m_AutoChannels IsNot Nothing) AndAlso (m_AutoChannels.ContainsKey(sKey) = True)) Then
                    Dim oAuto As clsAutoChannel = m_AutoChannels(sKey)
                    m_AutoChannels.Remove(sKey)
                    If ((m_ArePaging = True) AndAlso (m_ActiveGroupID = AUTO_GROUP_ID)) Then
                        Dim oItem As New VoipComm.VoipAudioItem
                        oItem.AudioType = VoipComm.CommEnums.AudioPageTypes.Channel
                        oItem.MacNum = MacNum
                        oItem.Channel = Channel
                        oItem.IPAddr = oAuto.IPAddr
                        oItem.DialCode = oAuto.DialCode
                        oItem.EncryptKey = oAuto.EncryptKey
                        ' AllowPage set to False tells the live page to drop this channel.
                        oItem.AllowPage = False 'Removes form active paging
                        m_UDPAudio.RemoveItemFromPage(oItem)
                    End If
                End If
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Function SetAddressForScope() As Boolean
        ' Copies the selected scope's audio and control endpoints into the four boxes. A forced
        ' item with the same ScopeID supplies its own addresses instead. With no selected scope
        ' the boxes are left untouched and False is returned.
        Dim bResult As Boolean
        Dim sAudioMcast As String
        Dim iAudioPort As Integer
        Dim sCtlMcast As String
        Dim iCtlPort As Integer
        '
        Try
            bResult = True
            If (cboScope.SelectedItem Is Nothing) Then
                bResult = False
            Else
                Dim oItem As VoipDataAccess.DataItems.dbScopeItem = CType(cboScope.SelectedItem, VoipDataAccess.DataItems.dbScopeItem)
                sAudioMcast = oItem.Address1
                iAudioPort = oItem.Port1
                sCtlMcast = oItem.Address2
                iCtlPort = oItem.Port2
                If ((m_ForceScope = True) AndAlso (m_ForcedItem IsNot Nothing) AndAlso (m_ForcedItem.ScopeID = oItem.ScopeID)) Then
                    sAudioMcast = m_ForcedItem.Address1
                    iAudioPort = m_ForcedItem.Port1
                    sCtlMcast = m_ForcedItem.Address2
                    iCtlPort = m_ForcedItem.Port2
                End If
                '
                txtAudioAddr.Text = sAudioMcast
                txtAudioPort.Text = CStr(iAudioPort)
                txtControlAddr.Text = sCtlMcast
                txtControlPort.Text = CStr(iCtlPort)
            End If
            '
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            bResult = False
        End Try
        Return bResult
    End Function
    '
    Private Sub SetAudioFileState()
        Try
            ' The file label, box and browse button follow the checkbox, so a disabled file cannot
            ' be edited or browsed.
            Dim bState As Boolean = chkAudioFile.Checked
            lblAudioFile.Enabled = bState
            txtAudioFile.Enabled = bState
            cmdBrowse.Enabled = bState
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub SetTextMsgState()
        Try
            Dim bState As Boolean = chkTextMsg.Checked
            lblTextMsg.Enabled = bState
            txtTextMsg.Enabled = bState
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub SetPageActive(ByVal GroupID As String, ByVal AudioFileName As String)
        ' The flags are reset before the controls lock, so drag state left over from an earlier
        ' page cannot block the new page's progress.
        Try
            m_ArePaging = True
            m_Stopping = False
            m_ActiveGroupID = GroupID
            m_ProgressMouseDown = False
            m_ProgressScrolling = False
            cmdStopPage.Enabled = True
            cmdStartPage.Enabled = False
            gbSettings.Enabled = False
            If (String.IsNullOrWhiteSpace(AudioFileName) = True) Then
                ' Seeking is possible only when a file is playing; a text-only page has no
                ' position.
                tbProgress.Enabled = False 'Not Audio Page
            Else
                tbProgress.Enabled = True
            End If
            Call SetStatusMsg("Page in progress...", WORK_COLOR)
            ' A modeless form shrinks to its compact view during a page.
            If (Me.Modal = False) Then Call SetupCollapsed(True) '$ Minimize when auto-paging
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Delegate Sub SetPageNotActiveDelegate(ByVal Result As Boolean, ByVal FileCode As VoipComm.clsUDPAudio.FileCodes, ByVal ResultMsg As String)
    Private Sub SetPageNotActive(ByVal Result As Boolean, ByVal FileCode As VoipComm.clsUDPAudio.FileCodes, ByVal ResultMsg As String)
        Try
            ' Me.Invoke waits until the UI thread has run the update, so the form is idle again
            ' before PageComplete returns. The FormClosing loop relies on this.
            If (Me.InvokeRequired = True) Then
                Me.Invoke(New SetPageNotActiveDelegate(AddressOf SetPageNotActive), New Object() {Result, FileCode, ResultMsg})
            Else
                ' The form expands again unless the user collapsed it, it is closing, or it is
                ' modal.
                If ((m_UserCollapsed = False) AndAlso (m_FormClosing = False) AndAlso (Me.Modal = False)) Then
                    Call SetupCollapsed(False)
                End If
                tbProgress.Enabled = False
                cmdStartPage.Enabled = True
                cmdStopPage.Enabled = False
                gbSettings.Enabled = True
                m_ProgressMouseDown = False
                m_ProgressScrolling = False
                m_ActiveGroupID = ""
                m_Deleg = Nothing
                ' Cleared only after the controls are restored. FormClosing's wait loop ends on
                ' this flag, and the event handlers check it.
                m_ArePaging = False
                Call SetResultMsg(Result, FileCode, ResultMsg)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Delegate Sub SetPageProgressDelegate(ByVal args As VoipComm.PageProgressArgs)
    Private Sub SetPageProgress(ByVal args As VoipComm.PageProgressArgs)
        Try
            ' BeginInvoke does not wait, so progress reports do not hold up the audio worker while
            ' the UI thread is busy.
            If (Me.InvokeRequired) Then 'Use BeginInvoke to keep UI responsive
                Me.BeginInvoke(New SetPageProgressDelegate(AddressOf SetPageProgress), New Object() {args})
            ElseIf ((m_ProgressMouseDown = False) AndAlso (m_ProgressScrolling = False)) Then
                ' Maximum is set before Value, so a new longer length accepts the position. Value
                ' changes only when the position is within range.
                If (tbProgress.Maximum <> args.TotalSecs) Then
                    tbProgress.Maximum = args.TotalSecs
                    lblLength.Text = GetTimeString(args.TotalSecs)
                End If
                If ((tbProgress.Value <> args.Position) AndAlso (args.Position >= tbProgress.Minimum) And (args.Position <= tbProgress.Maximum)) Then
                    tbProgress.Value = args.Position
                End If
                lblPosition.Text = GetTimeString(args.Position)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub SetResultMsg(ByVal Result As Boolean, ByVal FileCode As VoipComm.clsUDPAudio.FileCodes, ByVal ResultMsg As String)
        Dim sMsg As String = ""
        Try
            ' Success clears the status. Failure shows, in order of preference, the message from
            ' the worker, a text for the file code, or a generic error.
            If (Result = True) Then
                Call SetStatusMsg("", WORK_COLOR)
            Else
                If (String.IsNullOrWhiteSpace(ResultMsg) = False) Then
                    sMsg = ResultMsg
                Else
                    Select Case FileCode
                        Case VoipComm.clsUDPAudio.FileCodes.FileError
                            sMsg = "File Error : The audio file could not be loaded"
                        Case VoipComm.clsUDPAudio.FileCodes.BadSize
                            sMsg = "File Error : Audio file size is invalid"
                        Case VoipComm.clsUDPAudio.FileCodes.BadFormat
                            sMsg = "File Error : Unsupported file format"
                        Case VoipComm.clsUDPAudio.FileCodes.ConvertError
                            sMsg = "File Error:  Unable to convert or process file"
                        Case Else
                            sMsg = "Errors occurred while the page was being made"
                    End Select
                End If
                Call SetStatusMsg(sMsg, FAIL_COLOR)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Delegate Sub SetStatusMsgDelegate(ByVal msgStr As String, ByVal msgColor As Color)
    Private Sub SetStatusMsg(ByVal msgStr As String, ByVal msgColor As Color)
        Try
            ' Uses BeginInvoke, which does not wait, so callers on worker threads go on while the
            ' label updates later.
            If (StatusStrip1.InvokeRequired) Then
                StatusStrip1.BeginInvoke(New SetStatusMsgDelegate(AddressOf SetStatusMsg), New Object() {msgStr, msgColor})
            Else
                StatusLabelMsg.ForeColor = msgColor
                If (String.IsNullOrWhiteSpace(msgStr) = True) Then
                    ' A blank message becomes a single space, with the tooltip off. A real message
                    ' turns the tooltip on so that text cut off in the status strip can still be
                    ' read.
                    StatusLabelMsg.Text = " "
                    StatusLabelMsg.AutoToolTip = False
                Else
                    StatusLabelMsg.Text = msgStr
                    StatusLabelMsg.AutoToolTip = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub SetupButtonImages()
        Try
            ' The image follows the scaler's size choice and is applied again after each DPI
            ' rescale.
            If (m_Scaler.UseLargeImages = True) Then
                cmdBrowse.Image = My.Resources.OpenFolderLarge
            Else
                cmdBrowse.Image = My.Resources.OpenFolderSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Sub SetupCollapsed(ByVal CollapsedVal As Boolean)
        Try
            ' Layout is suspended so the moves and resize show as one change. Finally resumes it
            ' even on error.
            Me.SuspendLayout()
            If (CollapsedVal = True) Then
                gbSettings.Visible = False
                lblSettings.Visible = True
                lblSettings.BringToFront()
                pb1.Image = ImageList1.Images(ImgPlus)
                ' Collapsed layout: the progress panel sits below lblSettings, the control panel
                ' sits 5 scaled pixels below that, and the form loses the height by which the
                ' control panel moved up. For example, a label top of 20 and height of 16 put the
                ' progress panel at 46.
                PanelProgress.Top = CInt((1.5 * lblSettings.Top) + lblSettings.Height) 'Control needs to appear lower to avoid buttons
                PanelControls.Top = CInt(PanelProgress.Top + PanelProgress.Height + m_Scaler.ScaleHeightByCurrent(5))
                ' With a progress height of 40 and a spacing of 5, the control panel top is 91. An
                ' original control top of 300 and height of 400 then give a collapsed height of
                ' 191.
                Me.Height = CInt(m_OrigHeight - (m_OrigCtrlTop - PanelControls.Top))
                m_IsCollapsed = True
            Else
                gbSettings.Visible = True
                lblSettings.Visible = False
                lblSettings.SendToBack()
                pb1.Image = ImageList1.Images(ImgMinus)
                ' Expanding restores the geometry captured in Load exactly, not a value worked out
                ' again.
                PanelProgress.Top = m_OrigProgressTop
                PanelControls.Top = m_OrigCtrlTop
                Me.Height = m_OrigHeight
                m_IsCollapsed = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            Me.ResumeLayout(True)
        End Try
    End Sub
    '
    Private Function SetupForm() As Boolean
        ' Configures the controls from the caller's properties, the database and the registry,
        ' then fills the lists. The fill order matters: groups are read before any group list is
        ' built, and the key combo is filled before the scope selection runs SetupForSelectedGroup
        ' through cboScope_SelectedIndexChanged.
        Dim bSuccess As Boolean
        Dim sUnicastIP As String
        Dim oNetOption As VoipDataAccess.DataItems.dbNetOption = Nothing
        Try
            bSuccess = True
            '
            Me.StatusStrip1.ShowItemToolTips = True
            If (m_HasConverter = True) Then
                chkProcessAudio.Visible = True
            Else
                chkProcessAudio.Visible = False
                ' With the processing checkbox hidden, the unicast checkbox moves up into its
                ' place.
                chkUnicastAudio.Top = chkProcessAudio.Top
            End If
            ' The unicast option appears only when one valid channel is already held when Load
            ' runs. The title then shows that target IP.
            If (AllowUnicastAudio() = False) Then
                chkUnicastAudio.Visible = False
            Else
                sUnicastIP = GetUnicastAudioIP()
                If (String.IsNullOrWhiteSpace(sUnicastIP) = True) Then
                    chkUnicastAudio.Visible = False
                Else
                    chkUnicastAudio.Visible = True
                    Me.Text = String.Format("Send Sample Page - {0}", sUnicastIP)
                End If
            End If
            '
            Dim sFilter As String = "Windows Audio File (*.wav)|*.wav|RAW Audio File (*.raw)|*.raw|g722 Audio File (*.g722)|*.g722"
            If (m_HasConverter = True) Then
                sFilter += "|All Files (*.*)|*.*"
            Else
                sFilter += "|All Files (*.wav;*.raw;*.g722)|*.wav;*.raw;*.g722"
            End If
            OFD1.Filter = sFilter
            OFD1.FilterIndex = 1
            '
            If (dbAccess.NetOptions_GetOptions(oNetOption) = True) Then
                m_TTL = oNetOption.TTL
            Else
                m_TTL = DEF_NET_TTL 'Use default
            End If
            '
            dpInterval.ShowHours = False
            ' The repeat interval is limited to 1 to 300. A saved value that is missing,
            ' unreadable or not positive becomes 5.
            dpInterval.MinValue = 1
            dpInterval.MaxValue = 300
            Dim iRepeatInterval As Integer
            Try
                iRepeatInterval = CInt(Val(GetStringFromReg(REG_KEY_SAMPLE_REPEAT_INTERVAL, "5")))
            Catch
            End Try
            If (iRepeatInterval <= 0) Then iRepeatInterval = 5
            dpInterval.Duration = iRepeatInterval
            '
            txtAudioAddr.MaxLength = 15
            txtControlAddr.MaxLength = 15
            txtAudioPort.MaxLength = Len(CStr(PORT_MAX))
            txtControlPort.MaxLength = Len(CStr(PORT_MAX))
            txtTextMsg.MaxLength = 250
            txtTextMsg.Text = GetStringFromReg(REG_KEY_SAMPLE_TEXT_MSG, DEFAULT_TEXT_MSG)
            If (Len(txtTextMsg.Text) = 0) Then txtTextMsg.Text = DEFAULT_TEXT_MSG
            ' With nothing saved, audio is on and text is off.
            chkAudioFile.Checked = GetBoolFromReg(REG_KEY_SAMPLE_SEND_AUDIO, True)
            chkTextMsg.Checked = GetBoolFromReg(REG_KEY_SAMPLE_SEND_TEXT, False)
            '
            If (GetAudioGroups() = False) Then bSuccess = False
            If (FillFileBox() = False) Then bSuccess = False
            If (FillModeList() = False) Then bSuccess = False
            If (FillPriorityList() = False) Then bSuccess = False
            If (FillEncryptionList() = False) Then bSuccess = False
            ' Selecting a scope here runs the scope handler, which fills the group list. The
            ' explicit FillGroupList below then refreshes that list again.
            If (SetupForScope() = False) Then bSuccess = False
            If (FillGroupList() = False) Then bSuccess = False
            '
            Return bSuccess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function
    '
    Private Function SetupForScope() As Boolean
        ' Builds the scope combo with a Local entry at ScopeID 0, followed by any database scopes.
        ' It hides the combo when there are none, locks it for a forced scope, and sets the
        ' selection in Finally so the scope handler runs.
        Dim bResult As Boolean
        Dim bSuccess As Boolean
        Dim bScopeUsed As Boolean
        Dim bSetGroup As Boolean
        Dim iHeight As Integer
        Dim sAudioMcast As String = ""
        Dim sCtlMcast As String = ""
        Dim iAudioPort As Integer = 0
        Dim iCtlPort As Integer = 0
        Dim bSingleScope As Boolean
        Dim oScope As VoipDataAccess.DataItems.dbScopeItem
        Dim oItem As VoipDataAccess.DataItems.dbNetwork = Nothing
        Dim oScopes As List(Of VoipDataAccess.DataItems.dbScopeItem) = Nothing
        Dim iSetScope As Integer

        Try
            bSuccess = True
            bScopeUsed = False
            bSingleScope = False
            iSetScope = -1
            ' In single-channel auto mode the Local entry uses the V2 audio and control endpoints
            ' of the chosen device.
            If ((m_AllowAutoGroup = True) AndAlso (m_SingleAutoChannel = True) AndAlso (Len(m_SingleAutoMacNum) > 0)) Then
                If (dbAccess.Network_GetItem(oItem, m_SingleAutoMacNum) = False) Then
                    bSuccess = False
                Else
                    sAudioMcast = oItem.V2AudioMcast
                    iAudioPort = oItem.V2AudioPort
                    sCtlMcast = oItem.V2CtlMcast
                    iCtlPort = oItem.V2CtlPort
                End If
            End If
            ' When any endpoint is missing or a port is not positive, both pairs come from the
            ' network-wide defaults.
            If ((Len(sAudioMcast) = 0) Or (Len(sCtlMcast) = 0) Or (iAudioPort <= 0) Or (iCtlPort <= 0)) Then
                Call dbAccess.Network_GetAudioAddrToUse(sAudioMcast, iAudioPort)
                Call dbAccess.Network_GetControlAddrToUse(sCtlMcast, iCtlPort)
            End If
            oScope = New VoipDataAccess.DataItems.dbScopeItem
            oScope.MacNum = "00-00-00-00-00-00"
            oScope.ScopeID = 0
            oScope.ScopeType = 1
            oScope.Description = "Local"
            oScope.Address1 = sAudioMcast
            oScope.Port1 = iAudioPort
            oScope.Address2 = sCtlMcast
            oScope.Port2 = iCtlPort
            cboScope.Items.Clear()
            cboScope.Items.Add(oScope)
            ' A forced item with ScopeID 0 locks the form to the Local entry.
            If ((m_ForceScope = True) AndAlso (m_ForcedItem IsNot Nothing) AndAlso (m_ForcedItem.ScopeID = 0)) Then
                bSingleScope = True
            End If
            If (dbAccess.ScopeItems_GetAllAvail(1, oScopes) = False) Then
                bSuccess = False
            ElseIf ((oScopes IsNot Nothing) AndAlso (oScopes.Count > 0)) Then
                bScopeUsed = True 'Have other scopes
            End If
            If (bScopeUsed = True) Then 'Display scopes
                bSetGroup = True
                lblScope.Visible = True
                cboScope.Visible = True
                ' Single-channel auto mode keeps only Local in the combo, because the device's own
                ' endpoints are there.
                If ((m_AllowAutoGroup = True) AndAlso (m_SingleAutoChannel = True)) Then
                    bSetGroup = False 'Use Local range
                End If
                If (bSetGroup = True) Then
                    For Each oScope In oScopes
                        cboScope.Items.Add(oScope)
                        If ((m_ForceScope = True) AndAlso (Not m_ForcedItem Is Nothing) AndAlso (m_ForcedItem.ScopeID = oScope.ScopeID)) Then
                            iSetScope = cboScope.Items.Count - 1
                            bSingleScope = True
                        End If
                    Next
                End If
            Else 'Hide scopes
                lblScope.Visible = False
                cboScope.Visible = False
                ' Every child of gbSettings moves up by the gap between the scope and group
                ' combos, which closes the empty row left by the hidden scope.
                iHeight = cboGroup.Top - cboScope.Top
                If (iHeight > 0) Then
                    For Each ctrl As Control In gbSettings.Controls
                        ctrl.Top = ctrl.Top - iHeight
                    Next
                End If
            End If
            ' A single forced scope disables the scope combo and all four address and port fields,
            ' so the forced endpoints cannot be edited.
            If (bSingleScope = True) Then
                lblScope.Enabled = False
                cboScope.Enabled = False
                txtAudioAddr.Enabled = False
                lblAudioAddr.Enabled = False
                txtAudioPort.Enabled = False
                lblAudioPort.Enabled = False
                txtControlAddr.Enabled = False
                lblControlAddr.Enabled = False
                txtControlPort.Enabled = False
                lblControlPort.Enabled = False
            End If
            '
            bResult = bSuccess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            bResult = False
        Finally
            If (cboScope.Items.Count > 0) Then
                ' Selects the forced scope when it was found, otherwise the first entry. The
                ' assignment runs cboScope_SelectedIndexChanged.
                cboScope.SelectedIndex = If((iSetScope >= 0), iSetScope, 0)
            End If
        End Try
        Return bResult
    End Function
    '
    Private Function SetupForSelectedGroup() As Boolean
        ' Sets up the form for the selected group: its priority, whether it has its own multicast,
        ' the address boxes, the text and audio checkboxes, and the key combo.
        Dim bResult As Boolean
        Dim bSuccess As Boolean
        Dim sGroupID As String = ""
        Dim iPort As Integer = 0
        Dim sAddr As String = ""
        Dim bGroupInfo As Boolean = False
        Dim bAltAudioAddr As Boolean
        Dim oGroup As VoipDataAccess.DataItems.dbGroup = Nothing
        Try
            bSuccess = True
            bGroupInfo = False 'Don't have group info
            ' The previous alternate-address state is kept before it is overwritten, so that
            ' leaving such a group can put the scope addresses back.
            bAltAudioAddr = m_AltAudioAddr
            If (cboGroup.SelectedIndex >= 0) Then
                oGroup = CType(cboGroup.SelectedItem, VoipDataAccess.DataItems.dbGroup)
                If (oGroup Is Nothing) Then
                    bSuccess = False
                Else
                    sGroupID = oGroup.GroupID
                    If (m_UseGroupPriority = True) Then Call SelectComboByValue(cboPriority, oGroup.Priority)
                    ' A group with both a multicast address and a positive port supplies its own
                    ' audio endpoint. The control boxes are then hidden, since the scope supplies
                    ' that endpoint.
                    If ((Len(oGroup.MulticastAddr) > 0) And (oGroup.MulticastPort > 0)) Then
                        bGroupInfo = True
                        iPort = oGroup.MulticastPort
                        sAddr = oGroup.MulticastAddr
                    End If
                End If
            End If
            m_AltAudioAddr = bGroupInfo
            txtControlAddr.Visible = Not bGroupInfo
            lblControlAddr.Visible = Not bGroupInfo
            txtControlPort.Visible = Not bGroupInfo
            lblControlPort.Visible = Not bGroupInfo
            If (bGroupInfo = True) Then
                ' The scope fills all four boxes first. The group's audio address and port then
                ' replace the audio pair.
                If (SetAddressForScope() = False) Then bSuccess = False
                txtAudioAddr.Text = sAddr
                txtAudioPort.Text = CStr(iPort)
            Else
                ' Moving from a group with its own multicast to one without restores the scope's
                ' audio address and port.
                If ((bAltAudioAddr = True) AndAlso (SetAddressForScope() = False)) Then bSuccess = False
            End If
            '
            If (TextPageAllowed(bGroupInfo, sGroupID) = True) Then
                chkAudioFile.Enabled = True
                chkTextMsg.Enabled = True
            Else
                ' When text is not allowed, the checkboxes are forced to audio on and text off and
                ' then locked, so VerifySettings always sees a file request.
                chkAudioFile.Enabled = False
                chkTextMsg.Enabled = False
                chkAudioFile.Checked = True
                chkTextMsg.Checked = False
            End If
            If (EncryptKeyComboAllowed(sGroupID) = True) Then
                lblEncryptKey.Visible = True
                cboEncryptKey.Visible = True
            Else
                lblEncryptKey.Visible = False
                cboEncryptKey.Visible = False
            End If
            Call SetAudioFileState()
            Call SetTextMsgState()
            '
            bResult = bSuccess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            bResult = False
        End Try
        Return bResult
    End Function
    '
    Private Sub StopPagingOnForm()
        Try
            ' Without an audio object there is nothing to stop, so the form only returns to idle.
            If (m_UDPAudio Is Nothing) Then
                Call SetPageNotActive(True, VoipComm.clsUDPAudio.FileCodes.Unknown, "")
                Exit Sub
            End If
            ' The stop flag is set before the request, so progress and status events raised while
            ' the page winds down are ignored. The form returns to idle when PageComplete runs.
            m_Stopping = True
            If (m_ArePaging = True) Then Call SetStatusMsg("Stopping page.  Please wait...", WAIT_COLOR)
            Call m_UDPAudio.StopActiveCommand()
            cmdStopPage.Enabled = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub
    '
    Private Function TextPageAllowed(ByVal AltAudioAddr As Boolean, ByVal GroupID As String) As Boolean
        Dim bResult As Boolean
        Try
            ' Text pages are offered only for a database group without its own multicast address.
            If (AltAudioAddr OrElse GroupID = AUTO_GROUP_ID) Then
                bResult = False
            Else
                bResult = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            bResult = False
        End Try
        Return bResult
    End Function
    '
    Private Function VerifySettings(ByVal AltAudioAddr As Boolean, ByRef MsgShown As Boolean) As Boolean
        Dim bResult As Boolean
        Dim bSuccess As Boolean
        Dim iIndex As Integer
        Dim sTemp As String
        Dim bWatch As Boolean
        Dim iVal As Integer
        Dim sGroupID As String
        Dim sErrMsg As String
        Dim sMsgName As String = ""
        Dim oCtrl As Control
        Dim oTextBox As TextBox
        Dim oValues As List(Of Integer)
        Dim oAddrs As List(Of String)
        Dim iTotal As Integer

        Try
            Me.Cursor = Cursors.WaitCursor
            bResult = False
            MsgShown = False
            sErrMsg = ""
            sGroupID = ""
            oCtrl = Nothing
            oTextBox = Nothing
            oValues = New List(Of Integer)
            oAddrs = New List(Of String)
            ' With a group multicast only the audio pair is checked, because the control endpoint
            ' comes from the scope.
            iTotal = If(AltAudioAddr = True, 1, 2)
            If (sErrMsg = "") Then
                For iIndex = 1 To iTotal

                    Select Case iIndex
                        Case 1
                            oTextBox = txtAudioPort
                            sMsgName = "Audio"
                        Case 2
                            oTextBox = txtControlPort
                            sMsgName = "Control"
                    End Select
                    If (sErrMsg = "") Then
                        sTemp = Trim(oTextBox.Text)
                        If (Not ValidPort(sTemp)) Then
                            sErrMsg = "The " & sMsgName & " Port must be a valid number between " & PORT_MIN & " and " & PORT_MAX & "."
                            oCtrl = oTextBox
                        Else
                            iVal = CInt(Val(sTemp))
                            ' Writes the port back in its plain numeric form, so " 0050 " becomes
                            ' "50".
                            oTextBox.Text = CStr(iVal)
                            ' Only distinct values are collected. Two equal ports leave one entry,
                            ' which the uniqueness test below rejects.
                            If (oValues.Contains(iVal) = False) Then oValues.Add(iVal)
                        End If
                        If (Len(sErrMsg) > 0) Then Exit For
                    End If
                Next iIndex
            End If
            '
            If (sErrMsg = "") Then
                For iIndex = 1 To iTotal
                    bWatch = False
                    Select Case iIndex
                        Case 1
                            oTextBox = txtAudioAddr
                            sMsgName = "Audio"
                            bWatch = True
                        Case 2
                            oTextBox = txtControlAddr
                            sMsgName = "Control"
                            bWatch = False
                    End Select
                    If (sErrMsg = "") Then
                        sTemp = Trim(oTextBox.Text)
                        If (Not ValidMulticast(sTemp, bWatch)) Then
                            sErrMsg = "A valid " & sMsgName & " Multicast Address is required."
                            oCtrl = oTextBox
                        Else
                            ' The address is normalized by FixIP before it is written back and
                            ' compared.
                            sTemp = FixIP(sTemp)
                            oTextBox.Text = sTemp
                            If (oAddrs.Contains(sTemp) = False) Then oAddrs.Add(sTemp)
                        End If
                        If (Len(sErrMsg) > 0) Then Exit For
                    End If
                Next iIndex
            End If
            ' With two boxes checked, fewer than two distinct entries means the audio and control
            ' values are the same, for example 5000 for both ports.
            If ((sErrMsg = "") AndAlso (AltAudioAddr = False) AndAlso (oValues.Count <> 2)) Then
                sErrMsg = "Please enter a unique value for each individual port."
            End If
            If ((sErrMsg = "") AndAlso (AltAudioAddr = False) AndAlso (oAddrs.Count <> 2)) Then
                sErrMsg = "Please enter a unique value for each individual address."
            End If
            '
            If (sErrMsg = "") Then
                sTemp = ""
                If (cboGroup.SelectedIndex >= 0) Then
                    sTemp = CType(cboGroup.SelectedItem, VoipDataAccess.DataItems.dbGroup).GroupID
                    ' A real group ID must be all digits and at most 11 characters. For example,
                    ' "12345678901" passes and "123456789012" is cleared and rejected. The AUTO
                    ' pseudo-group skips this test.
                    If ((Len(sTemp) > 0) AndAlso (sTemp <> AUTO_GROUP_ID)) Then
                        If (AllDigits(sTemp) = False) Then
                            sTemp = ""
                        ElseIf (Len(sTemp) > 11) Then
                            sTemp = ""
                        End If
                    End If
                End If
                If (Len(sTemp) = 0) Then
                    sErrMsg = "A valid group must be selected for the sample page."
                Else
                    sGroupID = sTemp
                End If
            End If
            '
            If ((sErrMsg = "") AndAlso (chkAudioFile.Checked = False) And (chkTextMsg.Checked = False)) Then
                sErrMsg = "This page requires an audio file or a text message."
            End If
            '
            If ((sErrMsg = "") AndAlso (chkAudioFile.Checked = True)) Then
                sTemp = Trim(txtAudioFile.Text)
                txtAudioFile.Text = sTemp
                If (Len(sTemp) = 0) Then
                    sErrMsg = "A valid audio file must be selected for the sample page."
                    oCtrl = txtAudioFile
                ElseIf (File.Exists(sTemp) = False) Then
                    sErrMsg = "The audio file selected for the sample page could not be found."
                    oCtrl = txtAudioFile
                End If
            End If
            '
            If ((sErrMsg = "") AndAlso (chkTextMsg.Checked = True) AndAlso (TextPageAllowed(AltAudioAddr, sGroupID) = True)) Then
                sTemp = Trim(txtTextMsg.Text)
                txtTextMsg.Text = sTemp
                If (Len(sTemp) = 0) Then
                    sErrMsg = "A valid text message must be entered for the sample page."
                    oCtrl = txtTextMsg
                End If
            End If
            '
            If (sErrMsg = "") Then
                bSuccess = True
            Else
                MsgShown = True
                Me.Cursor = Cursors.Default
                MsgBox(sErrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Invalid Settings")
                If ((oCtrl IsNot Nothing) AndAlso (oCtrl.Enabled = True)) Then oCtrl.Focus()
            End If
            bResult = bSuccess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ' After an exception the result is bSuccess, which is False unless every check had
            ' already passed.
            bResult = bSuccess
        Finally
            ' Restores the cursor on every path, including the early return after a failed check.
            Me.Cursor = Cursors.Default
        End Try
        Return bResult
    End Function
    '
End Class
