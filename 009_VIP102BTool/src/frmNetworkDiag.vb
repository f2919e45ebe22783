Imports System.Threading
Imports VoipDataAccess.DataItems

Partial Friend Class frmNetworkDiag

#Region "Class Constants                                                                                   "

    ''' <summary>
    ''' Pixel offset used to place the details popup the first time it opens, and the starting value
    ''' of the remembered popup position before any popup has been closed.
    ''' </summary>
    Private Const DETAILS_OFFSET As Integer = 90
    Private Const IMAGE_CHECK As Integer = 0                'Index for the check box image on the grid
    Private Const IMAGE_X As Integer = 1                    'Index for the X image on the grid
    Private Const IMAGE_BLANK As Integer = 2                'Index for the blank image on the grid
    ''' <summary>
    ''' Number of pending sort requests at which ProcessBeaconItem sorts the grid at once instead of
    ''' leaving it to TimerSort. Below this count, requests are gathered into one timed sort so a
    ''' burst of beacons does not re-sort the grid on every update.
    ''' </summary>
    Private Const SORT_THRESHOLD As Integer = 50

    ''' <summary>
    ''' Cell positions within each dg1 row. ProcessBeaconItem fills cells by these indexes, so they
    ''' must follow the grid's column order. The Key cell holds the item key. The Loaded cell keeps
    ''' its image value in Tag. The IP cell keeps a sortable sequence in Tag. The Type cell keeps
    ''' the numeric device type in Tag.
    ''' </summary>
    Private Const IndexKey     As Integer = 0
    Private Const IndexCheck   As Integer = 1
    Private Const IndexLoaded  As Integer = 2
    Private Const IndexBroad   As Integer = 3
    Private Const IndexMulti   As Integer = 4
    Private Const IndexDropped As Integer = 5
    Private Const IndexSettings As Integer = 6
    Private Const IndexMac     As Integer = 7
    Private Const IndexName    As Integer = 8
    Private Const IndexIP      As Integer = 9
    Private Const IndexType    As Integer = 10

    Private Const NUM_COUNT          As Integer = 5         'Maximum count for received messages
    ''' <summary>
    ''' Works with the count of 5 that a beacon sets. Each check lowers the count by one, so a
    ''' device silent for five checks (about 25 seconds at 5000 ms) turns red.
    ''' </summary>
    Private Const CheckInterval      As Integer = 5000      'Number of milliseconds between message checks
    Private Const MsgInterval        As Integer = 10000      'Number of milliseconds between outgoing messages
    ''' <summary>
    ''' TimerSend starts on this short interval so the first tool beacon goes out about half a
    ''' second after diagnostics start. The first tick then switches the timer to MsgInterval.
    ''' </summary>
    Private Const InitMsgInterval    As Integer = 500       'Slower timer for the first initial outgoing
    Private Const LightOffInterval   As Integer = 750       'Number of milliseconds before turning the light off on the footer
    Private Const SortInterval       As Integer = 1000       'Minimum time between main sorts

#End Region

#Region "Class Variables                                                                                   "

    Private m_MinRowHeight As Integer               'Minimum height for rows on the grid
    Private m_BallRed As Image                      'Cached images for the grid
    Private m_BallGray As Image
    Private m_BallGreen As Image
    Private m_RedX As Image
    Private m_GreenCheck As Image
    Private m_BlankImage As Image
    Private m_NormBackColor As Color                'For changing from normal row display for drops
    Private m_NormForeColor As Color
    Private m_DropBackColor As Color
    Private m_DropForeColor As Color
    ''' <summary>
    ''' When True, ProcessBeaconItem discards incoming beacons, TimerCheck stops lowering counts and
    ''' TimerSend sends nothing.
    ''' </summary>
    Private m_Paused As Boolean                     'Used to indicate if we are paused
    Private m_AnyDropped As Boolean                 'Used as an indicator for when something gets dropped
    Private m_CurrentType As VoipComm.CommEnums.NetDiagTypes    'The current UDP type being diagnosed
    ''' <summary>
    ''' Set while code itself changes the cboMonitor selection, so cboMonitor_SelectedIndexChanged
    ''' does not start a restart from that change.
    ''' </summary>
    Private m_IgnoreClicks As Boolean               'Used to ignore clicks when we load the form
    Private m_AddingDevices As Boolean              'Set to true while we are adding devices to the system
    ''' <summary>
    ''' FormClosing refuses to close the form while this flag or m_AddingDevices is True.
    ''' </summary>
    Private m_Restarting As Boolean                 'Set to true when we are restarting network diagnostics
    Private m_FormTracker As clsFormTracker         'The tracker to handle the window location
    ''' <summary>
    ''' Changed through Interlocked. ProcessBeaconItem raises it, and PerformGridSort and
    ''' StartDiagnostics reset it to zero.
    ''' </summary>
    Private m_SortCount As Integer                  'Increment this to trigger a sort of the main grid
    Private myUDPComm As VoipComm.clsUDPComm = Nothing      'Class to handle the sending and receiving of UDP packets
    Private m_RenderLock As New Object              'Lock used when changing the rendering style
    Private m_RenderHC As Boolean                   'The current state of the HC rendering of the tool strip
    Private m_Scaler As New GuiScaler               'Used to handle the scaling of the GUI
    ''' <summary>
    ''' Guards m_NetItems, m_ShowItems and the grid rows. It is taken by beacon processing, the
    ''' check timer, filtering, the sort timer and the selection buttons.
    ''' </summary>
    Private m_ListLock As New Object                'Lock for accessing the grid and items

    ''' <summary>
    ''' Built by CreateToolItem during StartDiagnostics. TimerSend sends it only when it is not
    ''' Nothing.
    ''' </summary>
    Private m_ToolItem As VoipComm.DiscoveryInfo = Nothing  'The info for the tool beacon

    Private m_DetailsInit As Boolean = False        'Used to initialize the location of the details form
    ''' <summary>
    ''' Replaced with the popup's last position when it closes, so the next popup opens where the
    ''' user left the previous one.
    ''' </summary>
    Private m_DetailsLeft As Integer = DETAILS_OFFSET   'The offset relative to the parent for the details popup
    Private m_DetailsTop As Integer = DETAILS_OFFSET    'The offset relative to the parent for the details popup
    Private m_DetailsForm As frmTextMessage = Nothing   'Used as a special message box for details on a device
    ''' <summary>
    ''' Row whose Settings link is painted red while the popup shows its details. It is cleared when
    ''' the popup closes.
    ''' </summary>
    Private m_DetailsRow As DataGridViewRow = Nothing   'The row that is currently being visited for details

    Private m_NetOps As dbNetOption = Nothing               'Network options that we pull from the local database
    ''' <summary>
    ''' Loaded once in StartDiagnostics and reloaded after devices are added. When it is Nothing,
    ''' DeviceCanBeLoaded rejects every device and GetLoadedImageValue returns the blank image.
    ''' </summary>
    Private m_BoxRecs As Dictionary(Of String, dbBox) = Nothing 'Holds a keyed list of box records by MAC address
    Private m_DevTypes As Dictionary(Of Integer, dbDevType) = Nothing 'Holds a keyed list of dev types
    Private m_SubnetLookup As List(Of dbSubnet) = Nothing    'Subnets for faster lookups
    ''' <summary>
    ''' Maps an IP address to the result of the active-network test in ShowDeviceForFilters, so the
    ''' subnet search runs once per address while the entry is held.
    ''' </summary>
    Private m_CachedLookup As Dictionary(Of String, Boolean) = Nothing  'Holds a quick lookup state for previously-determined values

    ''' <summary>
    ''' Keys of the items whose rows are visible. SetItemVisible keeps it in step with row
    ''' visibility, and its count is the visible figure in SetMainCounts.
    ''' </summary>
    Private m_ShowItems As HashSet(Of String) = Nothing     'A hash array for the keys of the items we want to show
    ''' <summary>
    ''' Keyed by the beacon's ItemKey. Each entry owns exactly one row in dg1, and both are added
    ''' together in ProcessBeaconItem.
    ''' </summary>
    Private m_NetItems As Dictionary(Of String, clsNetDiagItem) = Nothing 'A key list of the current items based on the MAC or name string

#End Region

    ''' <summary>
    ''' Ties one discovered beacon to its grid row and its liveness counters. BroadCount and
    ''' MultiCount are set to 5 when a beacon of that kind arrives and lowered by one on each
    ''' TimerCheck tick. Dropped records that both counts reached zero and the drop was already
    ''' counted, so DroppedCount grows once per silent period rather than once per tick.
    ''' </summary>
    Private Class clsNetDiagItem
        Public Property Dropped As Boolean = False
        Public Property BroadCount As Integer = 0
        Public Property MultiCount As Integer = 0
        Public Property DroppedCount As Integer = 0
        Public Property BeaconItem As VoipComm.DiscoveryInfo = Nothing
        Public Property GridRow As DataGridViewRow = Nothing
    End Class

    ''' <summary>
    ''' Gathers every visible, checked row that is a VIP beacon passing DeviceCanBeLoaded and builds
    ''' a box for each with DiscoveryHelper. After the user confirms, it hands that set to frmScan.
    ''' Toolbars stay disabled and m_AddingDevices stays set for the whole run, so the form cannot
    ''' close or restart midway. The Finally block restores both even after an exception.
    ''' UseDefaults is passed to BuildBoxFromInfo and picks the confirmation wording.
    ''' </summary>
    Private Sub AddDevicesToSystem(UseDefaults As Boolean)
        Dim lngAns As Integer
        Dim ImageValue As Integer
        Dim CanLoad As Boolean
        Dim BoxLookup As Dictionary(Of String, dbBox) = Nothing
        Dim IsBlocked As Boolean
        Dim BeaconItem As VoipComm.DiscoveryInfo
        Dim Key As String = ""
        Dim NetDiagItem As clsNetDiagItem
        Dim myEnum As Dictionary(Of String, clsNetDiagItem).Enumerator
        Dim NewBox As dbBox

        Try

            m_AddingDevices = True
            DisableToolBars()
            CloseDetailsForm()

            SyncLock m_ListLock

                IsBlocked = False   'Used to test if we have a box that is blocked
                ' Clearing the current cell ends any checkbox edit in progress, so the Check
                ' values read below include the user's last click.
                dg1.CurrentCell = Nothing
                myEnum = m_NetItems.GetEnumerator
                BoxLookup = New Dictionary(Of String, dbBox)

                'Put together a dbBox for all of the devices that we can load that
                '   are currently selected
                While myEnum.MoveNext
                    NetDiagItem = myEnum.Current.Value

                    ' Only rows that are both visible and hold True in the Check cell are
                    ' gathered. SetItemVisible unchecks rows as it hides them.
                    If (NetDiagItem.GridRow.Visible) AndAlso (NetDiagItem.GridRow.Cells(IndexCheck).Value = True) Then

                        If NetDiagItem.BeaconItem.DiscType <> VoipComm.CommEnums.DiscoveryTypes.VIPBeacon Then
                            IsBlocked = True        'Set to true here because Tool Beacons may show up and aren't ever allowed to get added at this point
                        Else
                            BeaconItem = NetDiagItem.BeaconItem
                            Key = BeaconItem.MacNum

                            If Not DeviceCanBeLoaded(BeaconItem) Then
                                IsBlocked = True
                            Else
                                NewBox = VoipComm.DiscoveryHelper.BuildBoxFromInfo(BeaconItem, False, False, UseDefaults, USE_SECURE_COMM)
                                ' The lookup is keyed by MAC. If two selected items carry the same
                                ' MAC, Add raises an exception that the outer handler logs, and no
                                ' dialog appears.
                                If NewBox IsNot Nothing Then BoxLookup.Add(Key, NewBox)
                            End If
                        End If

                    End If
                End While
            End SyncLock

            ' With nothing gathered, IsBlocked only chooses the wording: it shows whether some
            ' checked row was refused, or whether nothing usable was checked at all.
            If BoxLookup.Count = 0 Then
                'Nothing was selected
                If IsBlocked = True Then
                    MsgBox("The devices that were selected are not allowed to be added to the system at this time.", MsgBoxStyle.Exclamation, "Devices Not Allowed")
                Else
                    MsgBox("No devices have been selected that can be added to the system.", MsgBoxStyle.Exclamation, "Devices Required")
                End If
            Else
                If UseDefaults = True Then
                    lngAns = MsgBox("The selected devices will be added to the system using default data.  Do you want to continue?", MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Add Devices Using Defaults")
                Else
                    lngAns = MsgBox("The selected devices will be added to the system.  Do you want to continue?", MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Add Devices to System")
                End If

                If lngAns = MsgBoxResult.Yes Then

                    Dim aForm As New frmScan
                    ' The list lock was released before this modal dialog runs, so beacon updates
                    ' can keep changing the grid while the scan is shown.
                    aForm.SetScanPrescanned(BoxLookup)
                    aForm.ShowDialog()
                    aForm.Dispose()
                    aForm = Nothing

                    SyncLock m_ListLock

                        ' Box records are reloaded so the icons reflect the scan results. If the
                        ' reload fails, m_BoxRecs becomes Nothing, every row then fails
                        ' DeviceCanBeLoaded, and all Check cells become read-only.
                        If Not dbAccess.Boxes_GetAll(m_BoxRecs, New VoipDataAccess.DataSupport.BoxConditions) Then
                            m_BoxRecs = Nothing
                        End If

                        'Now we need to refresh the current icons on the grid
                        myEnum = m_NetItems.GetEnumerator
                        While myEnum.MoveNext
                            CanLoad = False
                            NetDiagItem = myEnum.Current.Value
                            BeaconItem = NetDiagItem.BeaconItem
                            With NetDiagItem.GridRow

                                ImageValue = GetLoadedImageValue(BeaconItem)
                                CanLoad = DeviceCanBeLoaded(BeaconItem)
                                ' Rows now showing the check image, or no longer loadable, are
                                ' unchecked so a second Add does not resend them. Read-only
                                ' follows CanLoad. The Tag keeps the numeric image value that
                                ' dg1_SortCompare uses for the Loaded column.
                                If ImageValue = IMAGE_CHECK Or Not CanLoad Then .Cells(IndexCheck).Value = False
                                .Cells(IndexCheck).ReadOnly = Not CanLoad
                                .Cells(IndexLoaded).Tag = ImageValue
                                .Cells(IndexLoaded).Value = GetLoadedImageFromValue(ImageValue)

                            End With
                        End While

                    End SyncLock

                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            EnableToolBars()
            m_AddingDevices = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds the multi-line text for the details popup. VIP beacons list MAC, name, type, network,
    ''' setup and version fields. Tool beacons list name, address, setup values and tool version.
    ''' Any other discovery type reaches no Case, so the empty builder returns an empty string. A
    ''' Nothing beacon or an exception also returns an empty string.
    ''' </summary>
    Private Function BuildDetailsString(BeaconItem As VoipComm.DiscoveryInfo) As String
        Dim id As Integer
        Dim strVersion As String = ""
        Dim WhoRev As String = ""

        Try
            If BeaconItem IsNot Nothing Then
                id = BeaconItem.DevType

                With New Text.StringBuilder(1000)
                    Select Case BeaconItem.DiscType
                        Case VoipComm.CommEnums.DiscoveryTypes.VIPBeacon
                            .Append("MAC Address = ")
                            .Append(BeaconItem.MacNum)
                            .Append(vbNewLine)

                            .Append("Name = ")
                            .Append(BeaconItem.BoxName)
                            .Append(vbNewLine)

                            .Append("Type = ")
                            .Append(GetDevTypeDesc(BeaconItem))
                            .Append(vbNewLine)

                            ' The Channels line appears only when the beacon reports a positive
                            ' count.
                            If BeaconItem.Channels > 0 Then
                                .Append("Channels = ")
                                .Append(CStr(BeaconItem.Channels))
                                .Append(vbNewLine)
                            End If

                            .Append("IP Address = ")
                            .Append(BeaconItem.IPAddr)
                            .Append(vbNewLine)

                            .Append("Subnet Mask = ")
                            .Append(BeaconItem.NetMask)
                            .Append(vbNewLine)

                            .Append("Gateway IP Address = ")
                            .Append(BeaconItem.Gateway)
                            .Append(vbNewLine)

                            .Append("Setup Port = ")
                            .Append(CStr(BeaconItem.SetupPort))
                            .Append(vbNewLine)

                            .Append("Setup Multicast Address = ")
                            .Append(BeaconItem.SetupMcast)
                            .Append(vbNewLine)

                            ' The numeric device type goes to FixSoftwareRev so the revision text
                            ' is formatted for that type.
                            strVersion = DEVINFO.FixSoftwareRev(BeaconItem.GetVersion, BeaconItem.RevString, id)

                            .Append("Software Rev = ")
                            .Append(strVersion)
                            .Append(vbNewLine)

                            ' The startup rev line needs a non-blank RevString. It is hidden when
                            ' DEVINFO knows the type and that type's StartupRevType is non-zero.
                            ' An unknown type still shows the line.
                            If String.IsNullOrWhiteSpace(BeaconItem.RevString) = False Then
                                Dim CheckString As Boolean = True
                                If DEVINFO.IsValidDevice(id) = True Then
                                    If DEVINFO(id).StartupRevType <> 0 Then
                                        'Don't show a startup rev if we don't need one
                                        CheckString = False
                                    End If
                                End If
                                If CheckString = True Then
                                    .Append("Startup Rev = ")
                                    .Append(BeaconItem.RevString)
                                    .Append(vbNewLine)
                                End If
                            End If

                            ' The platform line is left out whenever FixPlatformRev returns blank
                            ' text.
                            WhoRev = VoipDeviceInfo.DeviceInfo.FixPlatformRev(BeaconItem.PlatformRev, BeaconItem.PlatformTag, "")
                            If String.IsNullOrWhiteSpace(WhoRev) = False Then
                                .Append("Platform Rev = ")
                                .Append(WhoRev)
                                .Append(vbNewLine)
                            End If

                            .Append("Minimum Tool Version = ")
                            .Append(CStr(BeaconItem.ToolVersMajor))
                            .Append(".")
                            .Append(CStr(BeaconItem.ToolVersMinor))
                            .Append(vbNewLine)

                        Case VoipComm.CommEnums.DiscoveryTypes.ToolBeacon
                            .Append("Name = ")
                            .Append(BeaconItem.BoxName)
                            .Append(vbNewLine)

                            .Append("IP Address = ")
                            .Append(BeaconItem.IPAddr)
                            .Append(vbNewLine)

                            .Append("Setup Port = ")
                            .Append(CStr(BeaconItem.SetupPort))
                            .Append(vbNewLine)

                            .Append("Setup Multicast Address = ")
                            .Append(BeaconItem.SetupMcast)
                            .Append(vbNewLine)

                            .Append("Tool Version = ")
                            ' RevString, which CreateToolItem fills with the full version text, is
                            ' preferred. Major.minor is used only when RevString is empty.
                            If Len(BeaconItem.RevString) > 0 Then
                                .Append(BeaconItem.RevString)
                            Else
                                .Append(BeaconItem.SoftwareMajor)
                                .Append(".")
                                .Append(BeaconItem.SoftwareMinor)
                            End If
                            .Append(vbNewLine)

                    End Select
                    Return .ToString
                End With
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Chooses the large or small image set according to m_Scaler.UseLargeImages. It must run
    ''' before any row exists, because ProcessBeaconItem and TimerCheck assign these cached images
    ''' and m_MinRowHeight. The form Load event calls it before StartDiagnostics.
    ''' </summary>
    Private Function CacheImages() As Boolean
        Try
            If m_Scaler.UseLargeImages = True Then
                m_BallRed = My.Resources.BallRedLarge                   'Cached images for the grid
                m_BallGray = My.Resources.BallGrayLarge
                m_BallGreen = My.Resources.BallGreenLarge
                m_RedX = My.Resources.RedXLarge
                m_GreenCheck = My.Resources.GreenCheckLarge
                m_BlankImage = My.Resources.BlankIconLarge.ToBitmap
                ' A 36-pixel row minimum for 32-pixel images, and 20 for 16-pixel ones, leaves a
                ' 4-pixel margin. ProcessBeaconItem applies it to new rows only when it exceeds
                ' the row's own minimum.
                m_MinRowHeight = 36
                StatusStrip1.ImageScalingSize = New Size(32, 32)
            Else
                m_BallRed = My.Resources.BallRedSmall                   'Cached images for the grid
                m_BallGray = My.Resources.BallGraySmall
                m_BallGreen = My.Resources.BallGreenSmall
                m_RedX = My.Resources.RedXSmall
                m_GreenCheck = My.Resources.GreenCheckSmall
                m_BlankImage = My.Resources.BlankIconSmall.ToBitmap
                m_MinRowHeight = 20
                StatusStrip1.ImageScalingSize = New Size(16, 16)
            End If
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Close raises FormClosed, and DetailsFormClosed then disposes the popup and clears
    ''' m_DetailsForm, so callers do not reset it themselves.
    ''' </summary>
    Private Sub CloseDetailsForm()
        Try
            If m_DetailsForm IsNot Nothing Then
                m_DetailsForm.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Fills m_ToolItem, the beacon TimerSend sends out. Version fields come from WhoAmIVers. The
    ''' setup port and multicast address come from NetRec when it exists; otherwise they keep the
    ''' DiscoveryInfo defaults. The result is still True when NetRec is Nothing. Only an exception
    ''' returns False.
    ''' </summary>
    Private Function CreateToolItem(NetRec As dbNetOption) As Boolean

        Dim blnResult As Boolean

        Try
            blnResult = True

            'Now we create a copy of this information for our class
            m_ToolItem = New VoipComm.DiscoveryInfo(VoipComm.CommEnums.DiscoveryTypes.ToolBeacon)
            m_ToolItem.SoftwareMajor = WhoAmIVers.Major
            m_ToolItem.SoftwareMinor = WhoAmIVers.Minor
            m_ToolItem.RevString = WhoAmIVers.ToString

            'The Setup port and address have to be set from the current database which includes the defaults
            If NetRec IsNot Nothing Then
                m_ToolItem.SetupPort = NetRec.NetworkPort
                m_ToolItem.SetupMcast = NetRec.ControlAddress
            End If

            'Need the hostname and IP address
            Dim strName As String = Net.Dns.GetHostName
            m_ToolItem.BoxName = strName

            'Get the IP address from the host name, but don't cause an exception if the host name won't resolve
            Dim IPAddress As Net.IPAddress = clsNetInterface.GetLocalIPAddress
            ' When no local address is found, the beacon carries an empty IPAddr instead of the
            ' any-address text.
            If IPAddress.ToString() = Net.IPAddress.Any.ToString Then
                'This is simply the default number of 0.0.0.0
                m_ToolItem.IPAddr = ""
            Else
                m_ToolItem.IPAddr = IPAddress.ToString()
            End If

            Return blnResult

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The handler is removed before Dispose so no further BeaconPresent events reach
    ''' ProcessBeaconItem from this client. Clearing myUDPComm makes TimerSend skip sending until
    ''' StartDiagnostics creates a new client.
    ''' </summary>
    Private Sub DestroyUDPClient()
        Try
            If myUDPComm IsNot Nothing Then
                RemoveHandler myUDPComm.BeaconPresent, AddressOf ProcessBeaconItem
                myUDPComm.Dispose()
                myUDPComm = Nothing
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the link color while m_DetailsRow still points at the row, and remembers the popup
    ''' position for the next open. It then disposes the popup and drops both references, so the
    ''' next link click builds a fresh popup.
    ''' </summary>
    Private Sub DetailsFormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs)
        Try
            SetDetailsLinkColor(m_DetailsRow, False)
            RemoveHandler m_DetailsForm.FormClosed, AddressOf DetailsFormClosed
            m_DetailsLeft = m_DetailsForm.Left
            m_DetailsTop = m_DetailsForm.Top
            m_DetailsForm.Dispose()
            m_DetailsForm = Nothing
            m_DetailsRow = Nothing
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether a device may be checked and added. The result starts True, and each test can
    ''' only turn it False. The device must be a VIP beacon; box records and device types must be
    ''' loaded; any existing box record must not be Loaded or BadPasswd; the MAC must be valid; and
    ''' the type must be known to the database and DEVINFO and be visible. An exception gives False.
    ''' Example: a VIP beacon whose MAC has a StateLoaded record returns False, so its Check cell is
    ''' made read-only.
    ''' </summary>
    Private Function DeviceCanBeLoaded(BeaconItem As VoipComm.DiscoveryInfo) As Boolean
        Dim strMac As String
        Dim typeVal As Integer

        Try
            DeviceCanBeLoaded = True

            If BeaconItem.DiscType <> VoipComm.CommEnums.DiscoveryTypes.VIPBeacon Then
                DeviceCanBeLoaded = False
            ElseIf m_BoxRecs Is Nothing Or m_DevTypes Is Nothing Then
                DeviceCanBeLoaded = False
            Else
                strMac = BeaconItem.MacNum
                typeVal = BeaconItem.DevType

                If DeviceCanBeLoaded = True AndAlso m_BoxRecs.ContainsKey(strMac) = True Then
                    'If we have a record for this MAC, then follow the scan state
                    Select Case m_BoxRecs(strMac).ScanState
                        Case VoipDeviceInfo.ScanStates.StateLoaded, VoipDeviceInfo.ScanStates.StateBadPasswd
                            DeviceCanBeLoaded = False
                    End Select
                End If

                If DeviceCanBeLoaded = True AndAlso ValidMacNum(strMac) = False Then
                    DeviceCanBeLoaded = False
                End If

                'If we still can be loaded, make sure that we have a dev type and it is valid for this application
                If DeviceCanBeLoaded = True Then
                    If m_DevTypes.ContainsKey(typeVal) = False Then
                        DeviceCanBeLoaded = False
                    ElseIf DEVINFO.IsValidDevice(typeVal) = False Then
                        DeviceCanBeLoaded = False
                    ElseIf DEVINFO(typeVal) Is Nothing Then
                        DeviceCanBeLoaded = False
                    ElseIf DEVINFO(typeVal).DeviceVisible = False Then
                        DeviceCanBeLoaded = False
                    End If
                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            DeviceCanBeLoaded = False
        End Try

    End Function

    ''' <summary>
    ''' Called with EnableToolBars around long operations, adding devices and restarting, so the
    ''' user cannot start a second one meanwhile.
    ''' </summary>
    Private Sub DisableToolBars()
        Try
            tsbAdd.Enabled = False
            tsbAddDefaults.Enabled = False
            tsbPause.Enabled = False
            tsbClearAll.Enabled = False
            tsbSelectAll.Enabled = False
            tsbSettings.Enabled = False
            cboMonitor.Enabled = False
            cboDevType.Enabled = False
            tsbRestart.Enabled = False
            tsbResetDropped.Enabled = False
            cmdApplyFilters.Enabled = False
            cmdClearFilters.Enabled = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Turns every listed control on regardless of its state before DisableToolBars ran.
    ''' </summary>
    Private Sub EnableToolBars()
        Try
            tsbAdd.Enabled = True
            tsbAddDefaults.Enabled = True
            tsbPause.Enabled = True
            tsbClearAll.Enabled = True
            tsbSelectAll.Enabled = True
            tsbSettings.Enabled = True
            cboMonitor.Enabled = True
            cboDevType.Enabled = True
            tsbRestart.Enabled = True
            tsbResetDropped.Enabled = True
            cmdApplyFilters.Enabled = True
            cmdClearFilters.Enabled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds m_DevTypes and the type filter combo from DevTypes_GetAll. The first combo entry
    ''' has value -1 and blank text; it is selected and stands for no type filter. Every record
    ''' enters the lookup, keeping the first when a DevType repeats. Only types DEVINFO marks
    ''' visible appear in the combo. EndUpdate in Finally keeps the combo from staying frozen after
    ''' a failure.
    ''' </summary>
    Private Function FillDeviceTypes() As Boolean
        Dim TypeItems As List(Of dbDevType) = Nothing
        Dim RecVal As Integer

        Try
            FillDeviceTypes = True

            If m_DevTypes Is Nothing Then
                m_DevTypes = New Dictionary(Of Integer, dbDevType)
            Else
                m_DevTypes.Clear()
            End If

            cboDevType.BeginUpdate()
            cboDevType.Items.Clear()

            cboDevType.Items.Add(New clsItemForList(-1, ""))
            cboDevType.SelectedIndex = 0
            cboDevType.Width = m_Scaler.ScaleWidthByCurrent(180)

            If Not dbAccess.DevTypes_GetAll(TypeItems) Then
                FillDeviceTypes = False
            Else
                'Now we create a copy of this information for our class
                For Each TypeRec In TypeItems
                    RecVal = TypeRec.DevType

                    'Always add the record to the lookup
                    If m_DevTypes.ContainsKey(RecVal) = False Then
                        m_DevTypes.Add(RecVal, TypeRec)
                    End If

                    'Only add it to the display if the device is visible
                    If DEVINFO(RecVal).DeviceVisible = True Then
                        cboDevType.Items.Add(New clsItemForList(RecVal, TypeRec.Description))
                    End If
                Next

            End If

        Catch ex As Exception
            FillDeviceTypes = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboDevType.EndUpdate()
        End Try

    End Function

    ''' <summary>
    ''' Re-applies the current BoxFilter to every item under the list lock, reading name, IP and
    ''' type from the row's cells. The Finally block refreshes counts, filter highlighting and sort
    ''' order even if a row fails, then resumes layout. It returns False on any exception.
    ''' </summary>
    Private Function FilterDeviceList() As Boolean
        Dim ShowDevice As Boolean
        Dim BoxName As String
        Dim IPAddress As String
        Dim DevType As Integer
        Dim NetDiagItem As clsNetDiagItem
        Dim myEnum As Dictionary(Of String, clsNetDiagItem).Enumerator

        Try
            FilterDeviceList = True

            SyncLock m_ListLock
                Try
                    dg1.CurrentCell = Nothing
                    dg1.SuspendLayout()

                    myEnum = m_NetItems.GetEnumerator
                    While myEnum.MoveNext
                        NetDiagItem = myEnum.Current.Value

                        With NetDiagItem.GridRow
                            BoxName = CStr(.Cells(IndexName).Value)
                            IPAddress = CStr(.Cells(IndexIP).Value)

                            'Get the type ID from the tag since the value includes the full description
                            DevType = CInt(.Cells(IndexType).Tag)
                            ShowDevice = ShowDeviceForFilters(BoxName, IPAddress, DevType)
                            SetItemVisible(NetDiagItem, ShowDevice)
                        End With
                    End While
                Catch ex As Exception
                    FilterDeviceList = False
                    Trace.WriteLine(ex.ToString)
                Finally
                    SetMainCounts()
                    SetupDisplayForFilters()
                    PerformGridSort()
                    dg1.ResumeLayout()
                End Try
            End SyncLock

        Catch ex As Exception
            FilterDeviceList = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Tool beacons get the fixed text " PC Tool". Other beacons get their database description, or
    ''' empty text when the type is unknown, passed with OneWayFlag through BuildDevTypeDesc. Thread
    ''' interruption or abort quietly returns an empty string.
    ''' </summary>
    Private Function GetDevTypeDesc(BeaconItem As VoipComm.DiscoveryInfo) As String
        Dim ID As Integer
        Dim strResult As String = ""

        Try
            If BeaconItem.DiscType = VoipComm.CommEnums.DiscoveryTypes.ToolBeacon Then
                strResult = " PC Tool"
            Else
                ID = BeaconItem.DevType
                If m_DevTypes IsNot Nothing Then
                    If m_DevTypes.ContainsKey(ID) = True Then
                        strResult = m_DevTypes(ID).Description
                    End If
                End If
                strResult = DEVINFO.BuildDevTypeDesc(strResult, ID, BeaconItem.OneWayFlag)
            End If
            Return strResult
        Catch ex As ThreadInterruptedException
            'Do nothing just quit.
        Catch ex As ThreadAbortException
            'Do nothing just quit.
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Maps an IMAGE_ value to its cached image. Any other value, IMAGE_BLANK included, gives the
    ''' blank image.
    ''' </summary>
    Private Function GetLoadedImageFromValue(ImageValue As Integer) As Image
        Dim imgResult As Image = m_BlankImage

        Try
            Select Case ImageValue
                Case IMAGE_CHECK : imgResult = m_GreenCheck
                Case IMAGE_X : imgResult = m_RedX
                Case Else
                    imgResult = m_BlankImage
            End Select
            Return imgResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return imgResult
        End Try
    End Function

    ''' <summary>
    ''' Chooses the Loaded column image value. Only VIP beacons with a box record get a non-blank
    ''' result: Loaded or BadPasswd give the check, Ignored gives blank, and any other state gives
    ''' the X. With no record, no box records or a non-VIP beacon, the result is blank. Stored in
    ''' the cell Tag, the value orders the Loaded column: check 0, X 1, blank 2.
    ''' </summary>
    Private Function GetLoadedImageValue(BeaconItem As VoipComm.DiscoveryInfo) As Integer
        Dim lngResult As Integer = IMAGE_BLANK

        Try
            'The device must be a VIP beacon to be loaded into the system
            'We do a quick check to see if we already have a box record.  If so, then we use that data
            '   to test if we should be able to load this device
            If BeaconItem.DiscType = VoipComm.CommEnums.DiscoveryTypes.VIPBeacon AndAlso
                        m_BoxRecs IsNot Nothing Then

                If m_BoxRecs.ContainsKey(BeaconItem.MacNum) Then
                    Select Case m_BoxRecs(BeaconItem.MacNum).ScanState
                        Case VoipDeviceInfo.ScanStates.StateLoaded, VoipDeviceInfo.ScanStates.StateBadPasswd
                            lngResult = IMAGE_CHECK
                        Case VoipDeviceInfo.ScanStates.StateIgnored
                            lngResult = IMAGE_BLANK
                        Case Else
                            lngResult = IMAGE_X
                    End Select
                End If
            End If
            Return lngResult
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return lngResult
        End Try
    End Function

    ''' <summary>
    ''' Order matters here. The shared filter is created before its values fill the text boxes,
    ''' images are cached before any row exists, and StartDiagnostics runs last. m_IgnoreClicks
    ''' stays True throughout, so filling cboMonitor does not start a restart. The Finally block
    ''' clears the flag.
    ''' </summary>
    Private Sub frmNetworkDiag_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            m_IgnoreClicks = True
            m_Restarting = False
            m_AddingDevices = False
            m_CurrentType = VoipComm.CommEnums.NetDiagTypes.MonitorBoth
            m_FormTracker = Nothing
            m_CachedLookup = New Dictionary(Of String, Boolean)

            InitBoxFilter()
            CacheImages()
            SetPausedState(False)
            ' Creates m_FormTracker, which FormClosed later uses to save the window geometry.
            SizeFromRegistry()

            'To get the tool's icon to display on the window
            Me.Icon = My.Resources.Network

            m_DetailsLeft = DETAILS_OFFSET      'The offset relative to the parent for the details popup
            m_DetailsTop = DETAILS_OFFSET       'The offset relative to the parent for the details popup
            m_DetailsInit = False

            ' A handler on this static event keeps a reference to the form, so FormClosed removes
            ' it again.
            AddHandler Microsoft.Win32.SystemEvents.UserPreferenceChanged, AddressOf UserPreferenceChanged
            SetupToolStrips()

            ScaleToolStripImages()
            FillDeviceTypes()
            txtName.Text = BoxFilter.NameFilter
            txtIPAddr.Text = BoxFilter.AddrFilter
            SelectTypeFilter(BoxFilter.TypeFilter)
            SetActiveNetworkCheck(BoxFilter.ActiveFilter)
            SetupDisplayForFilters()

            ' The grid's normal colors are captured so tsbResetDropped can restore dropped cells
            ' to them.
            m_NormBackColor = dg1.DefaultCellStyle.BackColor                'For changing from normal row display for drops
            m_NormForeColor = dg1.DefaultCellStyle.ForeColor
            m_DropBackColor = Color.FromArgb(255, 255, 192)
            m_DropForeColor = Color.Black
            SetAnyDroppedState(False)

            cboMonitor.Items.Clear()
            cboMonitor.Items.Add(New clsItemForList(VoipComm.CommEnums.NetDiagTypes.MonitorBoth, "Setup and Debug Addresses"))
            cboMonitor.Items.Add(New clsItemForList(VoipComm.CommEnums.NetDiagTypes.MonitorSetup, "Setup Address Only"))
            cboMonitor.Items.Add(New clsItemForList(VoipComm.CommEnums.NetDiagTypes.MonitorDebug, "Debug Address Only"))
            cboMonitor.Items.Add(New clsItemForList(VoipComm.CommEnums.NetDiagTypes.MonitorCustom, "Custom Address..."))
            ' Selecting the first entry here does not restart diagnostics, because m_IgnoreClicks
            ' is still True.
            cboMonitor.SelectedIndex = 0
            cboMonitor.Width = m_Scaler.ScaleWidthByCurrent(200)

            'Initial formatting for the grid
            Dim cs As New DataGridViewCellStyle
            cs.Alignment = DataGridViewContentAlignment.MiddleCenter
            colLoaded.HeaderCell.Style = cs
            colBroadcast.HeaderCell.Style = cs
            colMulticast.HeaderCell.Style = cs
            colDropped.HeaderCell.Style = cs
            colCheck.MinimumWidth = m_Scaler.ScaleWidthByCurrent(40)
            colLoaded.MinimumWidth = m_Scaler.ScaleWidthByCurrent(65)
            colBroadcast.MinimumWidth = m_Scaler.ScaleWidthByCurrent(65)
            colMulticast.MinimumWidth = m_Scaler.ScaleWidthByCurrent(65)
            colDropped.MinimumWidth = m_Scaler.ScaleWidthByCurrent(60)
            colSettings.MinimumWidth = m_Scaler.ScaleWidthByCurrent(60)
            ' This initial sort on type gives dg1 a SortedColumn. PerformGridSort and the
            ' SortedColumn.Index checks in ProcessBeaconItem rely on it.
            dg1.Sort(colDevType, ComponentModel.ListSortDirection.Ascending)

            ' Only the last column fills the remaining width, with a scaled minimum; every other
            ' column keeps a fixed width.
            For Index As Integer = 0 To dg1.Columns.Count - 1
                If Index = dg1.Columns.Count - 1 Then
                    dg1.Columns(Index).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    dg1.Columns(Index).MinimumWidth = m_Scaler.ScaleWidthByCurrent(125)
                Else
                    dg1.Columns(Index).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                End If
            Next

            ' On failure any partly filled subnet list is cleared rather than left half-loaded.
            If dbAccess.Subnets_GetAllForLookup(m_SubnetLookup, True) = False Then
                If m_SubnetLookup IsNot Nothing Then m_SubnetLookup.Clear()
            End If

            ' The first start always monitors both addresses, matching the combo entry selected
            ' above.
            If StartDiagnostics(VoipComm.CommEnums.NetDiagTypes.MonitorBoth, "", 0) = False Then
                MsgBox("Errors occurred and Network Diagnostics may not be fully functional.", MsgBoxStyle.Exclamation, "Error")
            End If

            'This is to place the cursor in the first text box and set it for the entire entry
            txtName.Focus()
            ' Puts the caret at the end of any remembered name filter instead of selecting it.
            If String.IsNullOrWhiteSpace(txtName.Text) = False Then
                txtName.SelectionStart = txtName.Text.Length
                txtName.SelectionLength = 0
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' Closing is refused while AddDevicesToSystem or RestartDiagnostics runs. Both still touch the
    ''' grid, timers and toolbars after their dialogs return.
    ''' </summary>
    Private Sub frmNetworkDiag_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            If (m_AddingDevices = True) Or (m_Restarting = True) Then
                e.Cancel = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Timers are stopped both before and after the UDP client is destroyed. No tick can send
    ''' through a client being torn down, and a timer turned back on during teardown is stopped
    ''' again. Geometry is saved only when the tracker was initialized.
    ''' </summary>
    Private Sub frmNetworkDiag_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            StopAllTimers()
            DestroyUDPClient()
            StopAllTimers()
            CloseDetailsForm()

            If m_FormTracker IsNot Nothing Then
                If m_FormTracker.Initialized = True Then
                    SaveStringToReg(REG_KEY_NETDIAG_WIDTH, CStr(m_FormTracker.Width))
                    SaveStringToReg(REG_KEY_NETDIAG_HEIGHT, CStr(m_FormTracker.Height))
                    SaveStringToReg(REG_KEY_NETDIAG_LEFT, CStr(m_FormTracker.Left))
                    SaveStringToReg(REG_KEY_NETDIAG_TOP, CStr(m_FormTracker.Top))
                    SaveStringToReg(REG_KEY_NETDIAG_STATE, CStr(CInt(m_FormTracker.WindowState)))
                    m_FormTracker.HaltTracker()
                End If
            End If

            RemoveHandler Microsoft.Win32.SystemEvents.UserPreferenceChanged, AddressOf UserPreferenceChanged

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The base scaling runs first, then the tracked factor is updated, then the grid columns are
    ''' scaled. Images come last because ScaleToolStripImages reads UseLargeImages, which the new
    ''' factor may change.
    ''' </summary>
    Protected Overrides Sub ScaleControl(factor As SizeF, specified As BoundsSpecified)
        Try
            'Allow the automatic scale algorithm to adjust the controls first
            MyBase.ScaleControl(factor, specified)

            'Adjust our tracking of the scale factor
            m_Scaler.AdjustCurrentFactor(factor)

            'Now work on the special grid column scaling
            GuiScaler.ScaleDataGridViewColumns(dg1, factor)

            ScaleToolStripImages()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Ignored while code sets the selection. Choosing the type already running does nothing,
    ''' except Custom, which always restarts so the user is asked for an address again.
    ''' </summary>
    Private Sub cboMonitor_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMonitor.SelectedIndexChanged
        Dim NewMonitor As VoipComm.CommEnums.NetDiagTypes
        Try
            'This item is disabled if we are doing a custom, but make sure that we are not breaking again in some manner
            If m_IgnoreClicks = False Then
                NewMonitor = DirectCast(cboMonitor.SelectedItem, clsItemForList).ItemVal

                'If we are going back to the same thing, then don't bother restoring unless it is custom which is always fresh.
                If (NewMonitor <> m_CurrentType) Or (NewMonitor = VoipComm.CommEnums.NetDiagTypes.MonitorCustom) Then
                    RestartDiagnostics(NewMonitor)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the controls into the shared BoxFilter, then re-filters the grid. The active-network
    ''' state comes from tsbActive.Tag. No type selection stores -1, meaning no type filter.
    ''' </summary>
    Private Sub cmdApplyFilters_Click(sender As Object, e As EventArgs) Handles cmdApplyFilters.Click
        Dim id As Integer

        Try

            BoxFilter.NameFilter = txtName.Text
            BoxFilter.AddrFilter = txtIPAddr.Text
            BoxFilter.ActiveFilter = CBool(tsbActive.Tag)
            If cboDevType.SelectedItem IsNot Nothing Then
                id = DirectCast(cboDevType.SelectedItem, clsItemForList).ItemVal
                BoxFilter.TypeFilter = id
            Else
                BoxFilter.TypeFilter = -1
            End If

            FilterDeviceList()

            ShiftFocusAfterFilter(sender)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the controls to empty values, clears the shared filter, then re-filters so every row
    ''' becomes visible again.
    ''' </summary>
    Private Sub cmdClearFilters_Click(sender As Object, e As EventArgs) Handles cmdClearFilters.Click
        Try

            txtName.Text = ""
            txtIPAddr.Text = ""
            SelectTypeFilter(-1)
            SetActiveNetworkCheck(False)

            BoxFilter.ClearAllFilters(True)
            FilterDeviceList()

            ShiftFocusAfterFilter(sender)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reacts only to the Settings link column (6) on a data row. The item key is read from cell 0.
    ''' The beacon is cloned under the lock so the popup text comes from a snapshot even if later
    ''' beacons replace BeaconItem. An open popup is reused with new text, and the red marking moves
    ''' from the previously shown row to this one.
    ''' </summary>
    Private Sub dg1_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dg1.CellContentClick
        Dim strKey As String
        Dim strText As String
        Dim gridRow As DataGridViewRow
        Dim BeaconItem As VoipComm.DiscoveryInfo

        Try

            If e.ColumnIndex = 6 And e.RowIndex >= 0 Then
                strKey = CStr(dg1.Rows(e.RowIndex).Cells(0).Value)
                If m_NetItems.ContainsKey(strKey) = True Then

                    'Take the last focused link on the grid and change the color back if we had it flagged
                    SetDetailsLinkColor(m_DetailsRow, False)

                    'Keep cloning this item in case the list changes
                    SyncLock m_ListLock
                        BeaconItem = m_NetItems(strKey).BeaconItem.Clone
                        gridRow = m_NetItems(strKey).GridRow
                    End SyncLock

                    strText = BuildDetailsString(BeaconItem)

                    'new window each time
                    If m_DetailsForm Is Nothing Then
                        m_DetailsForm = New frmTextMessage
                        m_DetailsForm.MessageTitle = "Details"
                        m_DetailsForm.MessageString = strText
                        AddHandler m_DetailsForm.FormClosed, AddressOf DetailsFormClosed
                        SetDetailsFormLocation()
                        m_DetailsForm.Show(Me)
                        'Put the focus back on this form so that we can allow movements on the main form and see it relative to this one
                        Me.Focus()
                    Else
                        m_DetailsForm.SetTextMessage(strText)
                    End If

                    'Change the color of the link to our lookup row
                    SetDetailsLinkColor(gridRow, True)
                    m_DetailsRow = gridRow

                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Handles three columns; other columns keep the grid's default comparison. Loaded compares the
    ''' Tag image values, so ascending gives check, X, blank. Dropped reads the rows in reverse
    ''' order, so larger counts come first when the grid sorts ascending. IP compares the Tag
    ''' sequence from BuildIPSeq. If an exception occurs, e.Handled stays False and the default
    ''' comparison applies.
    ''' </summary>
    Private Sub dg1_SortCompare(sender As Object, e As DataGridViewSortCompareEventArgs) Handles dg1.SortCompare
        'We pass in Name as a string so that we can do a case insensitive sort
        'We pass in Broadcast and Multicast as numbers so they end up sorting numerically
        'We pass in the IP Address as a full numeric value so that we sort in an octet sense
        Try
            Select Case e.Column.Index
                Case 2
                    'Loaded
                    SyncLock m_ListLock
                        Dim val1 As Integer = CInt(dg1.Rows(e.RowIndex1).Cells(2).Tag)
                        Dim val2 As Integer = CInt(dg1.Rows(e.RowIndex2).Cells(2).Tag)
                        e.SortResult = val1.CompareTo(val2)
                        e.Handled = True
                    End SyncLock
                Case 5
                    'Dropped
                    SyncLock m_ListLock
                        Dim val1 As Integer = CInt(dg1.Rows(e.RowIndex2).Cells(5).Value)
                        Dim val2 As Integer = CInt(dg1.Rows(e.RowIndex1).Cells(5).Value)
                        e.SortResult = val1.CompareTo(val2)
                        e.Handled = True
                    End SyncLock
                Case 9
                    SyncLock m_ListLock
                        Dim val1 As String = CStr(dg1.Rows(e.RowIndex1).Cells(9).Tag)
                        Dim val2 As String = CStr(dg1.Rows(e.RowIndex2).Cells(9).Tag)
                        e.SortResult = String.Compare(val1, val2)
                        e.Handled = True
                    End SyncLock
            End Select

        Catch ex As Exception
            'no action
        End Try
    End Sub

    ''' <summary>
    ''' Enter in a filter field applies the filters. Because the sender is the text box or combo,
    ''' ShiftFocusAfterFilter leaves focus where it is.
    ''' </summary>
    Private Sub TextFilter_KeyDown(sender As Object, e As KeyEventArgs) Handles txtName.KeyDown, txtIPAddr.KeyDown, cboDevType.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                cmdApplyFilters_Click(sender, New EventArgs)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Allow_IPDigits_Only may change CheckVal. A zero afterwards marks the key as rejected, and an
    ''' exception also rejects the key.
    ''' </summary>
    Private Sub txtIPAddr_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtIPAddr.KeyPress
        Dim CheckVal As Integer

        Try
            CheckVal = AscW(e.KeyChar)
            Allow_IPDigits_Only(CheckVal)
            If CheckVal = 0 Then e.Handled = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' Runs every CheckInterval. It lowers each count, paints a red ball at zero, and counts a
    ''' drop. Example: a broadcast beacon sets BroadCount to 5; with none after it, five ticks bring
    ''' it to 0 and the ball turns red. A drop counts only when both counts are zero, it was not
    ''' already counted, DroppedCount is below Integer.MaxValue so the increment cannot overflow,
    ''' and the row is visible. Hidden rows gather no drops.
    ''' </summary>
    Private Sub TimerCheck_Tick(sender As Object, e As EventArgs) Handles TimerCheck.Tick
        Dim NewCount As Integer

        Try
            'Get the number of counts since our last check
            If m_Paused = False Then
                SyncLock m_ListLock

                    Dim myEnum As Dictionary(Of String, clsNetDiagItem).Enumerator = m_NetItems.GetEnumerator
                    Dim NetItem As clsNetDiagItem

                    While myEnum.MoveNext
                        If m_Paused Then Exit While
                        NetItem = myEnum.Current.Value

                        NewCount = NetItem.BroadCount
                        If NewCount > 0 Then NetItem.BroadCount = NewCount - 1

                        NewCount = NetItem.MultiCount
                        If NewCount > 0 Then NetItem.MultiCount = NewCount - 1

                        If NetItem.BroadCount <= 0 Then NetItem.GridRow.Cells(IndexBroad).Value = m_BallRed
                        If NetItem.MultiCount <= 0 Then NetItem.GridRow.Cells(IndexMulti).Value = m_BallRed

                        'Now we add our current tally to the number received in the last interval
                        If (NetItem.Dropped = False) AndAlso (NetItem.BroadCount <= 0 And NetItem.MultiCount <= 0) AndAlso (NetItem.DroppedCount < Integer.MaxValue) AndAlso (NetItem.GridRow.Visible = True) Then
                            NetItem.Dropped = True
                            NetItem.DroppedCount += 1
                            NetItem.GridRow.Cells(IndexDropped).Value = NetItem.DroppedCount

                            'Change the row back color and fore color
                            NetItem.GridRow.Cells(5).Style.BackColor = m_DropBackColor
                            NetItem.GridRow.Cells(5).Style.ForeColor = m_DropForeColor
                            SetAnyDroppedState(True)
                        End If
                    End While
                End SyncLock
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' A one-shot timer. It turns itself off and grays the light, so the green light set by
    ''' TimerSend lasts LightOffInterval after each successful send.
    ''' </summary>
    Private Sub TimerOff_Tick(sender As Object, e As EventArgs) Handles TimerOff.Tick
        Try
            TimerOff.Enabled = False
            TSSToolLabel.Image = m_BallGray
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The first tick moves the interval from InitMsgInterval to MsgInterval. Each tick sends the
    ''' tool beacon twice, first as broadcast and then as multicast, by changing CommType on the
    ''' shared m_ToolItem. Any successful send lights the label green and starts TimerOff to gray it
    ''' again; if neither send succeeds, the label goes gray at once.
    ''' </summary>
    Private Sub TimerSend_Tick(sender As Object, e As EventArgs) Handles TimerSend.Tick
        Dim IsSuccess As Boolean
        Dim commMethod As Integer

        Try

            IsSuccess = False
            If TimerSend.Interval <> MsgInterval Then TimerSend.Interval = MsgInterval
            If (m_Paused = False) And (m_ToolItem IsNot Nothing) Then
                'Do both multicast or broadcast flags so that it turns green
                For commMethod = 1 To 2
                    'Always send out a broadcast packet so that devices that are discovered show up on this tool
                    If commMethod = 1 Then
                        m_ToolItem.CommType = VoipComm.CommEnums.BeaconCommTypes.Broadcast
                    Else
                        m_ToolItem.CommType = VoipComm.CommEnums.BeaconCommTypes.Multicast
                    End If

                    If myUDPComm IsNot Nothing Then
                        If myUDPComm.SendToolBeacon(m_ToolItem) = True Then
                            IsSuccess = True
                            TSSToolLabel.Image = m_BallGreen
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            If IsSuccess = True Then
                TimerOff.Enabled = True
            Else
                TSSToolLabel.Image = m_BallGray
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The count is tested again inside the lock. A zero there means another path already sorted,
    ''' so the timer just turns itself off. Otherwise PerformGridSort both sorts and disables the
    ''' timer.
    ''' </summary>
    Private Sub TimerSort_Tick(sender As Object, e As EventArgs) Handles TimerSort.Tick
        Try

            If m_SortCount > 0 Then
                SyncLock m_ListLock
                    If m_SortCount > 0 Then
                        PerformGridSort()
                    Else
                        TimerSort.Enabled = False
                    End If
                End SyncLock
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles only the button's state kept in Tag. BoxFilter is not changed until Apply is
    ''' clicked. Refresh repaints the strip so the new image appears at once.
    ''' </summary>
    Private Sub tsbActive_Click(sender As Object, e As EventArgs) Handles tsbActive.Click
        Dim NewState As Boolean

        Try
            NewState = Not CBool(tsbActive.Tag)
            SetActiveNetworkCheck(NewState)
            ToolStrip2.Refresh()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub tsbAdd_Click(sender As Object, e As System.EventArgs) Handles tsbAdd.Click
        Try
            AddDevicesToSystem(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub tsbAddDefaults_Click(sender As Object, e As EventArgs) Handles tsbAddDefaults.Click
        Try
            AddDevicesToSystem(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Unchecks every row, including rows hidden by the filters.
    ''' </summary>
    Private Sub tsbClearAll_Click(sender As Object, e As EventArgs) Handles tsbClearAll.Click
        Try
            SyncLock m_ListLock
                dg1.CurrentCell = Nothing
                For Each gridRow As DataGridViewRow In dg1.Rows
                    gridRow.Cells(IndexCheck).Value = False
                Next
            End SyncLock

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub tsbPause_Click(sender As Object, e As EventArgs) Handles tsbPause.Click
        Try
            SetPausedState(Not m_Paused)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when a drop was recorded. Counts and colors are reset, and Dropped is cleared, so
    ''' a device that is still silent is counted as dropped again on the next TimerCheck tick.
    ''' </summary>
    Private Sub tsbResetDropped_Click(sender As Object, e As EventArgs) Handles tsbResetDropped.Click
        Try
            SyncLock m_ListLock
                If m_AnyDropped = True Then
                    Try
                        dg1.SuspendLayout()

                        For Each NetItem As clsNetDiagItem In m_NetItems.Values
                            If NetItem.DroppedCount > 0 Then
                                NetItem.Dropped = False
                                NetItem.DroppedCount = 0
                                NetItem.GridRow.Cells(IndexDropped).Value = 0
                                NetItem.GridRow.Cells(IndexDropped).Style.BackColor = m_NormBackColor
                                NetItem.GridRow.Cells(IndexDropped).Style.ForeColor = m_NormForeColor
                            End If
                        Next
                        SetAnyDroppedState(False)
                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString)
                    Finally
                        dg1.ResumeLayout()
                    End Try
                End If
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Restarts with the current combo choice even when it matches the running type, unlike a combo
    ''' change.
    ''' </summary>
    Private Sub tsbRestart_Click(sender As Object, e As EventArgs) Handles tsbRestart.Click
        Dim NewMonitor As VoipComm.CommEnums.NetDiagTypes

        Try
            NewMonitor = DirectCast(cboMonitor.SelectedItem, clsItemForList).ItemVal
            RestartDiagnostics(NewMonitor)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Visible rows are checked when their Check cell is editable. Visible read-only rows are set
    ''' to False. Hidden rows are left as they are.
    ''' </summary>
    Private Sub tsbSelectAll_Click(sender As Object, e As EventArgs) Handles tsbSelectAll.Click
        Try
            SyncLock m_ListLock
                dg1.CurrentCell = Nothing
                For Each gridRow As DataGridViewRow In dg1.Rows
                    If gridRow.Visible = True Then
                        gridRow.Cells(IndexCheck).Value = Not gridRow.Cells(IndexCheck).ReadOnly
                    End If
                Next
            End SyncLock

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The settings dialog runs modally and is disposed when it closes.
    ''' </summary>
    Private Sub tsbSettings_Click(sender As Object, e As EventArgs) Handles tsbSettings.Click
        Dim aForm As frmSettingsDefault
        Try
            aForm = New frmSettingsDefault
            aForm.ShowDialog(Me)
            aForm.Dispose()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The Tag carries the toggle state that cmdApplyFilters_Click and ScaleToolStripImages read
    ''' back. The image size follows the scaler.
    ''' </summary>
    Private Sub SetActiveNetworkCheck(NewState As Boolean)
        Try
            tsbActive.Tag = NewState
            Dim useLarge As Boolean = m_Scaler.UseLargeImages
            If NewState = True Then
                tsbActive.Image = If(useLarge, My.Resources.CheckBoxLarge, My.Resources.CheckBoxSmall)
            Else
                tsbActive.Image = If(useLarge, My.Resources.CheckBoxEmptyLarge, My.Resources.CheckBoxEmptySmall)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Colors the reset button like a dropped cell while any drop is recorded, and returns it to
    ''' the strip colors otherwise.
    ''' </summary>
    Private Sub SetAnyDroppedState(State As Boolean)
        Try
            If State = True Then
                m_AnyDropped = True
                tsbResetDropped.BackColor = m_DropBackColor
                tsbResetDropped.ForeColor = m_DropForeColor
            Else
                m_AnyDropped = False
                tsbResetDropped.BackColor = ToolStrip1.BackColor
                tsbResetDropped.ForeColor = ToolStrip1.ForeColor
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' On first use the popup is placed near the parent's right edge. Example: parent Left 100,
    ''' Width 1000, popup Width 400 gives Left 100+1000-400-90 = 610, and Top is the parent Top plus
    ''' 90. Later opens reuse the position saved by DetailsFormClosed.
    ''' </summary>
    Private Sub SetDetailsFormLocation()
        Try
            m_DetailsForm.StartPosition = FormStartPosition.Manual
            If m_DetailsInit = False Then
                'Use the current parent's left postion minus the form width to move everything back on screen
                m_DetailsLeft = Me.Left + Me.Width - m_DetailsForm.Width - DETAILS_OFFSET
                m_DetailsTop = Me.Top + DETAILS_OFFSET
                m_DetailsInit = True
            End If
            clsFormTracker.SetFormLocation(m_DetailsForm, m_DetailsLeft, m_DetailsTop)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' A row with Index below zero is no longer in the grid, for example after StartDiagnostics
    ''' clears the rows, so it is skipped. Active rows get red link colors; inactive rows get the
    ''' column's own colors back.
    ''' </summary>
    Private Sub SetDetailsLinkColor(ByRef LinkRow As DataGridViewRow, IsActive As Boolean)
        Try
            If LinkRow IsNot Nothing Then
                If LinkRow.Index >= 0 Then
                    DirectCast(LinkRow.Cells(IndexSettings), DataGridViewLinkCell).LinkColor = If(IsActive = True, Color.Red, colSettings.LinkColor)
                    DirectCast(LinkRow.Cells(IndexSettings), DataGridViewLinkCell).ActiveLinkColor = If(IsActive = True, Color.Red, colSettings.ActiveLinkColor)
                    DirectCast(LinkRow.Cells(IndexSettings), DataGridViewLinkCell).VisitedLinkColor = If(IsActive = True, Color.Red, colSettings.VisitedLinkColor)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when visibility changes, or for a new item. A new row already starts Visible, so
    ''' without IsNewItem its key would never enter m_ShowItems. Hiding a row also unchecks it, so
    ''' rows that cannot be seen are never added to the system.
    ''' </summary>
    Private Sub SetItemVisible(NetDiagItem As clsNetDiagItem, ShowDevice As Boolean, Optional IsNewItem As Boolean = False)
        Dim strKey As String
        Try
            If (NetDiagItem IsNot Nothing) AndAlso (NetDiagItem.GridRow IsNot Nothing) AndAlso ((IsNewItem = True) Or (NetDiagItem.GridRow.Visible <> ShowDevice)) Then
                strKey = NetDiagItem.BeaconItem.ItemKey
                If ShowDevice = True Then
                    NetDiagItem.GridRow.Visible = True
                    m_ShowItems.Add(strKey)
                Else
                    NetDiagItem.GridRow.Visible = False
                    NetDiagItem.GridRow.Cells(IndexCheck).Value = False
                    m_ShowItems.Remove(strKey)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shows total rows against the visible keys. Example: 12 rows with 4 visible keys give "12
    ''' Devices Detected" and "4 of 12 Visible". An empty hash set counts as zero visible.
    ''' </summary>
    Private Sub SetMainCounts()
        Dim iCount As Integer
        Dim iVis As Integer

        Try
            iCount = dg1.Rows.Count
            If m_ShowItems IsNot Nothing Then
                iVis = m_ShowItems.Count
            End If
            TSSNumItems.Text = String.Format("{0} Devices Detected", iCount)
            lblNumVisible.Text = String.Format("{0} of {1} Visible", iVis, iCount)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The flag is set in Finally, so the paused state changes even if updating the button fails.
    ''' </summary>
    Private Sub SetPausedState(NewState As Boolean)
        Try
            If NewState = True Then
                tsbPause.BackColor = Color.Red
                tsbPause.ToolTipText = "Resume"
            Else
                tsbPause.BackColor = ToolStrip1.BackColor
                tsbPause.ToolTipText = "Pause"
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_Paused = NewState
        End Try
    End Sub

    ''' <summary>
    ''' Moves focus to the name box only when the sender is the Apply or Clear button, matched by
    ''' control Name. Other senders, such as the text boxes on Enter, keep focus.
    ''' </summary>
    Private Sub ShiftFocusAfterFilter(sender As Object)
        Dim aButton As ToolStripButton

        Try
            If sender IsNot Nothing Then
                If GetType(ToolStripButton).IsInstanceOfType(sender) Then
                    aButton = DirectCast(sender, ToolStripButton)

                    If aButton.Name = cmdApplyFilters.Name OrElse
                        aButton.Name = cmdClearFilters.Name Then
                        txtName.Focus()
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Handles BeaconPresent. A call arriving off the UI thread is re-posted with BeginInvoke
    ''' without waiting; the re-posted call checks m_Paused again. Beacons with an empty key are
    ''' ignored. A known key refreshes that row's liveness counts and only the cells whose values
    ''' changed. A new key builds and adds a row. Changes to the sorted column request a sort, which
    ''' is batched through m_SortCount.
    ''' </summary>
    Private Sub ProcessBeaconItem(sender As Object, e As VoipComm.BeaconEventArgs)
        Dim Key As String
        Dim ipSeq As String
        Dim DevString As String
        Dim IPString As String
        Dim isVis As Boolean
        Dim DevType As Integer
        Dim CanLoad As Boolean
        Dim NewItem As clsNetDiagItem = Nothing
        Dim BeaconItem As VoipComm.DiscoveryInfo

        Try
            If Not m_Paused Then
                If dg1.InvokeRequired Then
                    dg1.BeginInvoke(New ProcessBeaconItemDelegate(AddressOf ProcessBeaconItem), sender, e)
                Else
                    Dim shouldSort As Boolean = False

                    BeaconItem = e.BeaconItem
                    Key = BeaconItem.ItemKey
                    If Len(Key) > 0 Then
                        SyncLock m_ListLock

                            ' Visibility is judged from the incoming beacon's own name, address
                            ' and type, not from the cells about to be updated.
                            isVis = ShowDeviceForFilters(BeaconItem.DisplayName, BeaconItem.IPAddr, BeaconItem.DevType)

                            If m_NetItems.TryGetValue(Key, NewItem) Then
                                'We have a key record, so just update the fields
                                Dim GridRow As DataGridViewRow = NewItem.GridRow
                                ' A CommType of 0 refreshes the broadcast column and count; a
                                ' multicast beacon refreshes the multicast column. Either one
                                ' clears Dropped, so a later silence is counted as a new drop.
                                If BeaconItem.CommType = 0 Then
                                    GridRow.Cells(IndexBroad).Value = m_BallGreen
                                    NewItem.BroadCount = 5
                                    NewItem.Dropped = False
                                End If

                                If BeaconItem.CommType = VoipComm.CommEnums.BeaconCommTypes.Multicast Then
                                    GridRow.Cells(IndexMulti).Value = m_BallGreen
                                    NewItem.MultiCount = 5
                                    NewItem.Dropped = False
                                End If

                                'Mac Address
                                DevString = CStr(GridRow.Cells(IndexMac).Value)
                                ' Each cell is written only when its text differs. A change in the
                                ' column currently sorted on requests a sort.
                                If StrComp(DevString, BeaconItem.MacNum) <> 0 Then
                                    GridRow.Cells(IndexMac).Value = BeaconItem.MacNum
                                    If dg1.SortedColumn.Index = IndexMac Then shouldSort = True
                                End If

                                'Name
                                DevString = CStr(GridRow.Cells(IndexName).Value)
                                If StrComp(DevString, BeaconItem.DisplayName) <> 0 Then
                                    GridRow.Cells(IndexName).Value = BeaconItem.DisplayName
                                    If dg1.SortedColumn.Index = IndexName Then shouldSort = True
                                End If

                                'IP Address and Tag
                                DevString = CStr(GridRow.Cells(IndexIP).Value)
                                If StrComp(DevString, BeaconItem.IPAddr) <> 0 Then
                                    GridRow.Cells(IndexIP).Value = BeaconItem.IPAddr
                                    ipSeq = VoipDeviceInfo.DeviceSupport.BuildIPSeq(BeaconItem.IPAddr)
                                    If Len(ipSeq) > 0 Then
                                        GridRow.Cells(IndexIP).Tag = ipSeq
                                    Else
                                        GridRow.Cells(IndexIP).Tag = BeaconItem.IPAddr
                                    End If
                                    If dg1.SortedColumn.Index = IndexIP Then shouldSort = True
                                End If

                                'Fix for Issue 8913 - Rev 71
                                'Only check for a change with the type description if the items has changed for type or oneway
                                If (NewItem.BeaconItem.DevType <> BeaconItem.DevType) Or (NewItem.BeaconItem.OneWayFlag <> BeaconItem.OneWayFlag) Then

                                    'Get the device string to include the oneway flag and description
                                    IPString = GetDevTypeDesc(BeaconItem)

                                    'Look up the item from the grid cells collection that is stored in with the value
                                    DevString = CStr(GridRow.Cells(IndexType).Value)

                                    'Do the same for the tag since it includes the numeric value for performance during checks                        
                                    DevType = CInt(GridRow.Cells(IndexType).Tag)

                                    ' The type cell is reconsidered only when the stored beacon's
                                    ' type or one-way flag differs from the new one, which keeps
                                    ' GetDevTypeDesc off most beacons. It is then rewritten only
                                    ' if the numeric Tag or the text differ.
                                    If (DevType <> BeaconItem.DevType) OrElse (StrComp(DevString, IPString) <> 0) Then
                                        GridRow.Cells(IndexType).Value = IPString
                                        GridRow.Cells(IndexType).Tag = BeaconItem.DevType
                                        If dg1.SortedColumn.Index = IndexType Then shouldSort = True
                                    End If
                                End If
                                'End Fix for Issue 8913

                                'Fix for Issue 8181 - Rev 65
                                NewItem.BeaconItem = BeaconItem

                                ' The stored beacon is replaced with the newest, so the type
                                ' comparison above and the details popup use the latest values.
                                SetItemVisible(NewItem, isVis)
                                SetMainCounts()
                                'End Fix for Issue 8181

                                'Don't resort in this event if it isn't visible
                                If isVis = False Then
                                    ' A hidden row never requests a sort, even if one of its
                                    ' sorted cells changed.
                                    shouldSort = False
                                End If

                            Else

                                'Create the datarowgroup and insert into position since it doesn't exist
                                NewItem = New clsNetDiagItem
                                NewItem.BeaconItem = BeaconItem
                                NewItem.GridRow = New DataGridViewRow

                                ' The row keeps its own minimum height unless the cached one for
                                ' the current image size is larger.
                                If m_MinRowHeight > NewItem.GridRow.MinimumHeight Then
                                    NewItem.GridRow.MinimumHeight = m_MinRowHeight
                                End If

                                'Create the datagridview row and else
                                With NewItem.GridRow
                                    ' CreateCells gives the row the grid's column cell types, so
                                    ' values can be set before the row is added.
                                    .CreateCells(dg1)
                                    .Cells(IndexKey).Value = Key

                                    'Handle the loaded icon index
                                    Dim val As Integer = GetLoadedImageValue(BeaconItem)
                                    CanLoad = DeviceCanBeLoaded(BeaconItem)
                                    .Cells(IndexCheck).Value = False
                                    .Cells(IndexCheck).ReadOnly = Not CanLoad
                                    .Cells(IndexLoaded).Tag = val
                                    .Cells(IndexLoaded).Value = GetLoadedImageFromValue(val)

                                    ' The column not matched by this beacon starts red with its
                                    ' count at 0, so TimerCheck keeps it red until a beacon of
                                    ' that kind arrives.
                                    If BeaconItem.CommType = 0 Then
                                        .Cells(IndexBroad).Value = m_BallGreen
                                        NewItem.BroadCount = 5
                                    Else
                                        .Cells(IndexBroad).Value = m_BallRed
                                    End If

                                    If BeaconItem.CommType = VoipComm.CommEnums.BeaconCommTypes.Multicast Then
                                        .Cells(IndexMulti).Value = m_BallGreen
                                        NewItem.MultiCount = 5
                                    Else
                                        .Cells(IndexMulti).Value = m_BallRed
                                    End If

                                    .Cells(IndexDropped).Value = NewItem.DroppedCount
                                    .Cells(IndexMac).Value = BeaconItem.MacNum
                                    .Cells(IndexName).Value = BeaconItem.DisplayName
                                    .Cells(IndexIP).Value = BeaconItem.IPAddr

                                    'Handle the type picture and types
                                    .Cells(IndexType).Value = GetDevTypeDesc(BeaconItem)
                                    .Cells(IndexType).Tag = BeaconItem.DevType

                                    ipSeq = VoipDeviceInfo.DeviceSupport.BuildIPSeq(BeaconItem.IPAddr)
                                    If Len(ipSeq) > 0 Then
                                        .Cells(IndexIP).Tag = ipSeq
                                    Else
                                        .Cells(IndexIP).Tag = BeaconItem.IPAddr
                                    End If

                                End With

                                'Fix for Issue 8181 - Rev 65
                                shouldSort = isVis               'Don't resort in this event if it isn't visible
                                ' Visibility is set before the row joins the grid, and IsNewItem
                                ' forces the key into m_ShowItems. The row and dictionary entry
                                ' are added together so they stay paired.
                                SetItemVisible(NewItem, isVis, True)
                                dg1.Rows.Add(NewItem.GridRow)
                                m_NetItems.Add(Key, NewItem)
                                'End Fix for Issue 8181

                                SetMainCounts()
                                ' TimerCheck is turned on with the first device. StartDiagnostics
                                ' stops all timers, so counting resumes only once a device is
                                ' present.
                                TimerCheck.Enabled = True
                            End If

                            ' Example: 50 sort requests arriving inside one SortInterval trigger
                            ' an immediate sort; fewer wait for TimerSort, up to 1000 ms.
                            If shouldSort = True Then
                                Interlocked.Increment(m_SortCount)
                                If (m_SortCount >= SORT_THRESHOLD) Then
                                    PerformGridSort()
                                Else
                                    TimerSort.Enabled = True
                                End If
                            End If
                        End SyncLock
                    End If
                End If
            End If

        Catch ex As ThreadInterruptedException
            'no action
        Catch ex As ThreadAbortException
            'no action
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Delegate Sub ProcessBeaconItemDelegate(sender As Object, e As VoipComm.BeaconEventArgs)

    ''' <summary>
    ''' Re-sorts on the current column, keeping descending order if set and otherwise using
    ''' ascending. It needs SortedColumn, which the Load event provides. The Finally block zeroes
    ''' the pending count even when sorting fails.
    ''' </summary>
    Private Sub PerformGridSort()
        Try
            TimerSort.Enabled = False
            If dg1.SortOrder = SortOrder.Descending Then
                dg1.Sort(dg1.SortedColumn, ComponentModel.ListSortDirection.Descending)
            Else
                dg1.Sort(dg1.SortedColumn, ComponentModel.ListSortDirection.Ascending)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Interlocked.Exchange(m_SortCount, 0)
        End Try
    End Sub

    ''' <summary>
    ''' For Custom, the dialog is seeded with the last saved address and port; Val turns non-numeric
    ''' port text into 0. OK saves the entries and starts; Cancel leaves diagnostics running and
    ''' puts the combo back on m_CurrentType. m_IgnoreClicks keeps that reselection from re-entering
    ''' here. The Finally block re-enables the toolbars and clears m_Restarting.
    ''' </summary>
    Private Function RestartDiagnostics(DiagType As VoipComm.CommEnums.NetDiagTypes) As Boolean
        Dim strCustom As String = ""
        Dim lngPort As Integer
        Dim Index As Integer
        Dim CanStart As Boolean
        Dim IsSuccess As Boolean

        Try
            IsSuccess = False
            CanStart = True
            m_Restarting = True

            DisableToolBars()
            CloseDetailsForm()

            If DiagType = VoipComm.CommEnums.NetDiagTypes.MonitorCustom Then
                Dim aForm As New frmCustomAddress
                aForm.MulticastAddress = GetStringFromReg(REG_KEY_NETDIAG_ADDR, "")
                aForm.NetworkPort = CInt(Val(GetStringFromReg(REG_KEY_NETDIAG_PORT, "0")))
                If aForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    strCustom = aForm.MulticastAddress
                    lngPort = aForm.NetworkPort
                    SaveStringToReg(REG_KEY_NETDIAG_ADDR, strCustom)
                    SaveStringToReg(REG_KEY_NETDIAG_PORT, CStr(lngPort))
                Else
                    CanStart = False
                End If
                aForm.Dispose()
                aForm = Nothing
            End If

            'Custom decided if we can go (also OK was clicked above.)
            If CanStart = True Then
                If StartDiagnostics(DiagType, strCustom, lngPort) = True Then
                    IsSuccess = True
                Else
                    MsgBox("Errors occurred and Network Diagnostics may not be fully functional.", MsgBoxStyle.Exclamation, "Error")
                End If
            Else
                Try
                    m_IgnoreClicks = True
                    For Index = 0 To cboMonitor.Items.Count - 1
                        If m_CurrentType = DirectCast(cboMonitor.Items(Index), clsItemForList).ItemVal Then
                            cboMonitor.SelectedIndex = Index
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                Finally
                    m_IgnoreClicks = False
                End Try
            End If

            Return IsSuccess
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return IsSuccess
        Finally
            EnableToolBars()
            m_Restarting = False
        End Try
    End Function

    ''' <summary>
    ''' Swaps every toolbar image for the size the scaler chooses, then redraws the active-network
    ''' check. A Tag that is still Nothing, before the first SetActiveNetworkCheck, counts as
    ''' unchecked.
    ''' </summary>
    Private Sub ScaleToolStripImages()
        Try

            If m_Scaler.UseLargeImages = True Then
                Dim imageSize As New Size(32, 32)
                ToolStrip1.ImageScalingSize = imageSize
                ToolStrip2.ImageScalingSize = imageSize
                tsbRestart.Image = My.Resources.RefreshLarge
                tsbPause.Image = My.Resources.PauseLarge
                tsbSelectAll.Image = My.Resources.CheckBoxLarge
                tsbClearAll.Image = My.Resources.CheckBoxEmptyLarge
                tsbSettings.Image = My.Resources.GearLarge
                tsbAdd.Image = My.Resources.GreenPlusLarge
                tsbAddDefaults.Image = My.Resources.AddFileLarge
                tsbResetDropped.Image = My.Resources.UndoLarge
                cmdApplyFilters.Image = My.Resources.EditAppLarge
                cmdClearFilters.Image = My.Resources.BlackXLarge
            Else
                Dim imageSize As New Size(16, 16)
                ToolStrip1.ImageScalingSize = imageSize
                ToolStrip2.ImageScalingSize = imageSize
                tsbRestart.Image = My.Resources.RefreshSmall
                tsbPause.Image = My.Resources.PauseSmall
                tsbSelectAll.Image = My.Resources.CheckBoxSmall
                tsbClearAll.Image = My.Resources.CheckBoxEmptySmall
                tsbSettings.Image = My.Resources.GearSmall
                tsbAdd.Image = My.Resources.GreenPlusSmall
                tsbAddDefaults.Image = My.Resources.AddFileSmall
                tsbResetDropped.Image = My.Resources.UndoSmall
                cmdApplyFilters.Image = My.Resources.EditAppSmall
                cmdClearFilters.Image = My.Resources.BlackXSmall
            End If

            Dim isActive As Boolean
            If tsbActive.Tag Is Nothing Then
                isActive = False
            Else
                isActive = CBool(tsbActive.Tag)
            End If
            SetActiveNetworkCheck(isActive)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the combo entry whose value equals DevType and returns True. If none matches, the
    ''' first -1 entry is selected; if there is none, the selection is cleared. Example: asking for
    ''' a type missing from the list selects the blank entry and returns False.
    ''' </summary>
    Private Function SelectTypeFilter(DevType As Integer) As Boolean
        Dim aItem As clsItemForList
        Dim ItemType As Integer
        Dim unselectedIndex As Integer = -1

        Try
            If cboDevType.Items.Count > 0 Then
                For Index As Integer = 0 To cboDevType.Items.Count - 1
                    aItem = DirectCast(cboDevType.Items(Index), clsItemForList)
                    ItemType = aItem.ItemVal
                    If ItemType = DevType Then
                        cboDevType.SelectedIndex = Index
                        SelectTypeFilter = True
                        Exit For
                    End If

                    'We will subsequently set it to the item with -1 value if it exists
                    If (unselectedIndex < 0) AndAlso (ItemType = -1) Then
                        unselectedIndex = Index
                    End If
                Next
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            'If we failed to select the filter type, then transfer the -1 selection or just deselect the value
            If SelectTypeFilter = False Then
                If (unselectedIndex >= 0) And (unselectedIndex < cboDevType.Items.Count) Then
                    cboDevType.SelectedIndex = unselectedIndex
                ElseIf cboDevType.Items.Count > 0 Then
                    cboDevType.SelectedIndex = -1
                End If
            End If
        End Try

    End Function

    ''' <summary>
    ''' Highlights each filter control that holds a value in light green. The visible-count label
    ''' and separator appear only while a filter is set, and the Clear button turns red then. It
    ''' returns False only on an exception.
    ''' </summary>
    Private Function SetupDisplayForFilters() As Boolean
        Dim anyFilters As Boolean

        Try
            If String.IsNullOrWhiteSpace(BoxFilter.NameFilter) Then
                txtName.BackColor = SystemColors.Window
                txtName.ForeColor = SystemColors.WindowText
            Else
                anyFilters = True
                txtName.BackColor = Color.LightGreen
                txtName.ForeColor = Color.Black
            End If

            If String.IsNullOrWhiteSpace(BoxFilter.AddrFilter) Then
                txtIPAddr.BackColor = SystemColors.Window
                txtIPAddr.ForeColor = SystemColors.WindowText
            Else
                anyFilters = True
                txtIPAddr.BackColor = Color.LightGreen
                txtIPAddr.ForeColor = Color.Black
            End If

            If BoxFilter.HasTypeFilter Then
                anyFilters = True
                cboDevType.BackColor = Color.LightGreen
                cboDevType.ForeColor = Color.Black
            Else
                cboDevType.BackColor = SystemColors.Window
                cboDevType.ForeColor = SystemColors.WindowText
            End If

            If BoxFilter.ActiveFilter Then
                anyFilters = True
                tsbActive.BackColor = Color.LightGreen
                tsbActive.ForeColor = Color.Black
            Else
                tsbActive.BackColor = ToolStrip2.BackColor
                tsbActive.ForeColor = ToolStrip2.ForeColor
            End If

            'Change the visibility of the separator and the clear button
            tsSeparator3.Visible = anyFilters
            lblNumVisible.Visible = anyFilters

            If anyFilters Then
                cmdClearFilters.ForeColor = Color.Red
            Else
                cmdClearFilters.ForeColor = SystemColors.ControlText
            End If
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tests name, type and address filters in that order, and stops at the first that hides the
    ''' device. The active-network test runs only after all three pass. A blank address is hidden;
    ''' otherwise the address's subnet must exist and be active, and that answer is cached per
    ''' address. An exception returns the result reached so far.
    ''' </summary>
    Private Function ShowDeviceForFilters(BoxName As String, IPAddr As String, DevType As Integer) As Boolean
        Dim lookResult As Boolean

        Try
            ShowDeviceForFilters = True
            If BoxFilter.ShowForNameFilter(BoxName) = False Then
                ShowDeviceForFilters = False
            ElseIf BoxFilter.ShowForTypeFilter(DevType) = False Then
                ShowDeviceForFilters = False
            ElseIf BoxFilter.ShowForAddrFilter(IPAddr) = False Then
                ShowDeviceForFilters = False
            ElseIf BoxFilter.ActiveFilter = True Then
                'Look up the data in any active networks
                If String.IsNullOrWhiteSpace(IPAddr) Then
                    ShowDeviceForFilters = False
                ElseIf m_CachedLookup.TryGetValue(IPAddr, lookResult) Then
                    ShowDeviceForFilters = lookResult
                Else
                    Dim SubnetRec As dbSubnet

                    'Pass in the subnets here for caching in our layer
                    SubnetRec = dbAccess.Subnets_FindForAddress(IPAddr, True, m_SubnetLookup)
                    If SubnetRec Is Nothing Then
                        ShowDeviceForFilters = False
                    ElseIf SubnetRec.Active = False Then
                        ShowDeviceForFilters = False
                    End If

                    'Issue 8853 - Cache the value since the active flag process requires a lot of GUI updating with networking
                    m_CachedLookup.Add(IPAddr, ShowDeviceForFilters)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Missing registry values fall back to the current size, DefaultLeft and DefaultTop, and a
    ''' Normal window state. Stored text that CInt cannot convert raises an exception, and the
    ''' method returns False.
    ''' </summary>
    Private Function SizeFromRegistry() As Boolean
        Dim IsSuccess As Boolean
        Try
            IsSuccess = True

            m_FormTracker = New clsFormTracker
            m_FormTracker.Width = CInt(GetStringFromReg(REG_KEY_NETDIAG_WIDTH, CStr(Me.Width)))
            m_FormTracker.Height = CInt(GetStringFromReg(REG_KEY_NETDIAG_HEIGHT, CStr(Me.Height)))
            m_FormTracker.Left = CInt(GetStringFromReg(REG_KEY_NETDIAG_LEFT, CStr(DefaultLeft)))
            m_FormTracker.Top = CInt(GetStringFromReg(REG_KEY_NETDIAG_TOP, CStr(DefaultTop)))
            m_FormTracker.WindowState = CInt(GetStringFromReg(REG_KEY_NETDIAG_STATE, CStr(FormWindowState.Normal)))

            'Set the tracker and form parameters
            If (m_FormTracker.InitializeForm(Me) = False) Then
                IsSuccess = False
            End If
            Return IsSuccess

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Tears down the old client and timers, then clears all items under the lock. It loads box
    ''' records and network options only when they are missing, builds the tool beacon, and starts a
    ''' new UDP client. Any missing piece makes the result False, but startup continues as far as it
    ''' can. The Finally block records DiagType and turns TimerSend on only when the client started.
    ''' </summary>
    Private Function StartDiagnostics(DiagType As VoipComm.CommEnums.NetDiagTypes, CustomAddress As String, CustomPort As Integer) As Boolean
        Dim CanSetOptions As Boolean
        Dim Index As Integer
        Dim strStatus As Boolean
        Dim IsActive As Boolean
        Dim strList As New Text.StringBuilder(100)
        Dim addrList As List(Of VoipComm.SocketAddress) = Nothing

        Try
            CanSetOptions = True        'Used to test if we have what we need to create a diagnostics
            IsActive = False

            StopAllTimers()
            TimerOff.Interval = LightOffInterval
            TimerCheck.Interval = CheckInterval
            TimerSend.Interval = InitMsgInterval
            TimerSort.Interval = SortInterval

            Me.Text = "Network Diagnostics"
            DestroyUDPClient()
            ' Pending messages, such as beacon calls already queued by BeginInvoke, run here
            ' before the grid is cleared, so they cannot add rows after the reset.
            Application.DoEvents()
            ' Stopped again because beacon calls processed just above may have turned TimerCheck
            ' or TimerSort back on.
            StopAllTimers()

            SyncLock m_ListLock
                dg1.Rows.Clear()
                Interlocked.Exchange(m_SortCount, 0)

                If m_ShowItems Is Nothing Then
                    m_ShowItems = New HashSet(Of String)
                Else
                    m_ShowItems.Clear()
                End If

                If m_NetItems Is Nothing Then
                    m_NetItems = New Dictionary(Of String, clsNetDiagItem)
                Else
                    m_NetItems.Clear()
                End If

                SetMainCounts()
                SetAnyDroppedState(False)

            End SyncLock

            'Setting the state to false here so that the interface reflects the reset immediately to the user
            SetPausedState(False)

            'Need this to test for scan results
            If m_BoxRecs Is Nothing Then
                ' A failed load leaves m_BoxRecs as Nothing, which makes every device
                ' non-loadable.
                If Not dbAccess.Boxes_GetAll(m_BoxRecs, New VoipDataAccess.DataSupport.BoxConditions) Then
                    CanSetOptions = False
                    m_BoxRecs = Nothing
                End If
            End If

            'Need this to get the default net rec
            If m_NetOps Is Nothing Then
                If Not dbAccess.NetOptions_GetOptions(m_NetOps) Then
                    CanSetOptions = False
                    m_NetOps = Nothing
                End If
            End If

            'Need this to fill the tool's beacon 
            If CreateToolItem(m_NetOps) = False Then
                CanSetOptions = False
            End If

            strStatus = False
            myUDPComm = New VoipComm.clsUDPComm

            ' On failure the half-built client is destroyed. IsActive stays False, so TimerSend
            ' stays off.
            If myUDPComm.StartNetworkDiag(strStatus, DiagType, CustomAddress, CustomPort) = False Then
                CanSetOptions = False
                DestroyUDPClient()
            Else
                IsActive = True
                AddHandler myUDPComm.BeaconPresent, AddressOf ProcessBeaconItem
                ' A True strStatus from StartNetworkDiag still leaves monitoring running but
                ' reports the start as not fully functional.
                If strStatus Then CanSetOptions = False

                ' The title lists each client address as "address : port", separated by commas,
                ' and is left as plain text when the list is empty.
                addrList = myUDPComm.GetClientAddresses
                If (addrList IsNot Nothing) AndAlso (addrList.Count > 0) Then
                    For Index = 0 To addrList.Count - 1
                        If strList.Length > 0 Then strList.Append(", ")
                        strList.Append(addrList(Index).MultiAddress)
                        strList.Append(" : ")
                        strList.Append(CStr(addrList(Index).NetworkPort))
                    Next
                    If strList.Length > 0 Then
                        Me.Text = "Network Diagnostics - ( " & strList.ToString & " )"
                    End If
                End If

            End If
            Return CanSetOptions

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            m_CurrentType = DiagType

            'Only run the send timer if the diagnostics were started
            TimerSend.Enabled = IsActive
        End Try
    End Function

    ''' <summary>
    ''' Also grays the send light, since no beacon will go out until TimerSend runs again.
    ''' </summary>
    Private Sub StopAllTimers()
        Try
            TimerOff.Enabled = False
            TimerSend.Enabled = False
            TimerCheck.Enabled = False
            TimerSort.Enabled = False
            TSSToolLabel.Image = m_BallGray

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reacts only to the Accessibility category, which covers high-contrast changes, and rebuilds
    ''' the toolbar rendering.
    ''' </summary>
    Public Sub UserPreferenceChanged(sender As Object, e As Microsoft.Win32.UserPreferenceChangedEventArgs)
        Try
            If e.Category = Microsoft.Win32.UserPreferenceCategory.Accessibility Then
                SetupToolStrips()
            End If
        Catch ex As Exception
            'no action
        End Try
    End Sub

    ''' <summary>
    ''' In high contrast, one shared HCToolStripRenderer is installed once; m_RenderHC prevents
    ''' repeats. Leaving high contrast sets RenderMode on both strips, which replaces the custom
    ''' renderer. The lock keeps two calls from switching at the same time.
    ''' </summary>
    Private Sub SetupToolStrips()

        Try
            SyncLock m_RenderLock
                If SystemInformation.HighContrast = True Then
                    If m_RenderHC = False Then
                        ToolStrip2.BackColor = SystemColors.Control
                        Dim ts As New HCToolStripRenderer
                        ToolStrip1.Renderer = ts
                        ToolStrip2.Renderer = ts
                        m_RenderHC = True
                    End If
                Else
                    ToolStrip2.BackColor = SystemColors.ControlLight
                    Dim value As ToolStripRenderMode = GetRenderMode()
                    ToolStrip1.RenderMode = value
                    ToolStrip2.RenderMode = value
                    m_RenderHC = False
                End If
            End SyncLock

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

#Region "Shared Declarations"
    ''' <summary>
    ''' Shared, so the filter is created once and kept across instances of this form. Each new
    ''' window therefore starts with the last applied filters. The first argument is the inverse of
    ''' the registry clear-filters setting.
    ''' </summary>
    Public Shared Sub InitBoxFilter()
        Try
            If BoxFilter Is Nothing Then
                BoxFilter = New clsBoxFilter(Not GetBoolFromReg(REG_KEY_CLEAR_FILTERS, REG_DEF_CLEAR_FILTERS),
                                             "FilterDiagAddr",
                                             "FilterDiagName",
                                             "FilterDiagType",
                                             "FilterDiagActive")
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' Public properties to remember the form's default location on first launch.  
    '   Allow others to set it so that it fits in with their forms.
    Public Property DefaultLeft As Integer = 0
    ''' <summary>
    ''' SizeFromRegistry uses these only when no position has been saved yet.
    ''' </summary>
    Public Property DefaultTop As Integer = 0

    ''' <summary>
    ''' Shared filter state read by ShowDeviceForFilters and SetupDisplayForFilters, and written by
    ''' the Apply and Clear buttons.
    ''' </summary>
    Public Shared Property BoxFilter As clsBoxFilter
#End Region

End Class
