' Declares part of the application's main window and gives it one shared default instance, kept in
' a shared field that the DefInstance property fills through My.Forms. While DefInstance builds
' the form it raises a flag, and the constructor checks that flag to register itself as the
' default instance. The constructor then creates the scaler and the render lock, runs
' InitializeComponent and records the tab control's padding, so that order must stay. The rest
' holds the form's state: the search control, menu items, tab keys and their cache, node image
' indexes, key prefixes, layout constants, pending-change flags and MAC selection sets.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class frmMaine
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Friend Property MainSearchControl As VoipSearch.SearchControl
        Get
            ' CType passes Nothing through, so this returns Nothing until a control is stored; a
            ' field holding any other type throws InvalidCastException here.
            Return CType(m_MainSearchControl, VoipSearch.SearchControl)
        End Get
        Set(value As VoipSearch.SearchControl)
            ' Stores the value as given, with no check, so Nothing clears the search control.
            m_MainSearchControl = value
        End Set
    End Property
    ''' <summary>
    ''' Typed Object so that the form loads where WPF is absent; Nothing until the search box is
    ''' created by CreateSearchControl.
    ''' </summary>
    Private m_MainSearchControl As Object
    ''' <summary>
    ''' WithEvents lets Handles clauses on other members of this class bind to these items' events.
    ''' </summary>
    Friend WithEvents mnuSecureAdjustContext As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCSR As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSecurityBar6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuBoxContextReplace As System.Windows.Forms.ToolStripMenuItem

#Region "Shared Members"

    ''' <summary>
    ''' Backing field for DefInstance; it may still point to a disposed form until DefInstance is
    ''' next read.
    ''' </summary>
    Private Shared m_vb6FormDefInstance As frmMaine
    ''' <summary>
    ''' True only while the getter runs the My.Forms call, so the constructor can tell it is
    ''' building the default instance rather than an extra form made with New.
    ''' </summary>
    Private Shared m_InitializingDefInstance As Boolean

    ''' <summary>
    ''' The application's main window. It is the same object as the My.Forms default instance, so
    ''' the start (MainForm = DefInstance), OnCreateMainForm and every form that calls
    ''' frmMaine.DefInstance share one window; a disposed one is replaced by a new one.
    ''' </summary>
    Public Shared Property DefInstance() As frmMaine
        Get
            ' Example: after the main window is closed and disposed, the next read finds
            ' IsDisposed True and builds a fresh window instead of returning the dead one.
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                ' The constructor only sets the field itself when it is Nothing, so when a
                ' disposed form was replaced this assignment is what stores the new one.
                m_vb6FormDefInstance = My.Forms.frmMaine
                m_InitializingDefInstance = False
            End If
            Return m_vb6FormDefInstance
        End Get
        Set(ByVal Value As frmMaine)
            ' Overwrites the stored form without disposing the previous one.
            m_vb6FormDefInstance = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        ' The object built for DefInstance (through My.Forms) becomes the default instance.
        If m_vb6FormDefInstance Is Nothing AndAlso m_InitializingDefInstance Then
            m_vb6FormDefInstance = Me
        End If

        ' Both are used while InitializeComponent scales the form (ScaleControl).
        m_Scaler = New GuiScaler
        m_RenderLock = New Object

        InitializeComponent()

        ' DEFAULT_TAB_PADDING is ReadOnly, so only the constructor may assign it, and it must come
        ' after InitializeComponent so it holds the padding set there and not the control's
        ' default.
        DEFAULT_TAB_PADDING = MainTabControl.Padding
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' The Finally makes the base Dispose run even if disposing the component container throws.
        Try
            If Disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(Disposing)
        End Try
    End Sub

#End Region

#Region "Tab Access Members"

    ''' <summary>
    ''' These keys are case-sensitive strings, so the default Dictionary comparer in m_TabCache only
    ''' matches them in this exact lowercase spelling.
    ''' </summary>
    Private Const TabSummary As String = "summary"
    Private Const TabHwOptions As String = "hwoptions"
    Private Const TabProperties As String = "properties"
    Private Const TabNetwork As String = "network"
    Private Const TabInformaCast As String = "informacast"
    Private Const TabTime As String = "time"
    Private Const TabSystemProps As String = "systemprops"
    Private Const TabSerialCards As String = "serialcards"
    Private Const TabTalkback As String = "talkback"
    Private Const TabChannels As String = "channels"
    Private Const TabInputs As String = "inputs"
    Private Const TabHybridInputs As String = "hybridinputs"
    Private Const TabRelays As String = "relays"
    Private Const TabVirtRelays As String = "virtrelays"
    Private Const TabAuxInputs As String = "auxinputs"
    Private Const TabFlashers As String = "flashers"
    Private Const TabSchedule As String = "schedule"
    Private Const TabLedCtrl As String = "ledctrl"
    Private Const TabVideo As String = "video"
    Private Const TabSign As String = "sign"
    Private Const TabSerialProps As String = "serialprops"
    Private Const TabStrobe As String = "strobe"
    Private Const TabThreatLevels As String = "threatlevels"
    Private Const TabSynApps As String = "synapps"
    Private Const TabPolycom As String = "polycom"
    Private Const TabCistera As String = "cistera"
    Private Const TabGroups As String = "groups"
    Private Const TabSIP As String = "sip"
    Private Const TabNortel As String = "nortel"
    Private Const TabRouter As String = "router"
    Private Const TabSupervision As String = "supervision"

    ''' <summary>
    ''' Both stay Nothing until something assigns them; neither this constructor nor the field
    ''' declarations create them.
    ''' </summary>
    Private m_TabKeys As List(Of String)
    Private m_TabCache As Dictionary(Of String, TabPage)

#End Region

#Region "Navigation Members"

    ''' <summary>
    ''' One Integer per node kind, counting up from 0. TLIImg must stay the highest value because
    ''' LAST_NODE_IMAGE is defined from it.
    ''' </summary>
    Private Const NetImg As Integer = 0
    Private Const PageImg As Integer = 1
    Private Const StnImg As Integer = 2
    Private Const TrunkImg As Integer = 3
    Private Const BoxImg As Integer = 4
    Private Const BoxFadedImg As Integer = 5
    Private Const BoxRedImg As Integer = 6
    Private Const BoxBlueImg As Integer = 7
    Private Const BoxGreenImg As Integer = 8
    Private Const BoxYellowImg As Integer = 9
    Private Const BoxOrangeImg As Integer = 10
    Private Const OWSpkrImg As Integer = 11
    Private Const TBSpkrImg As Integer = 12
    Private Const TieLineImg As Integer = 13
    Private Const IOUnitImg As Integer = 14
    Private Const ServerImg As Integer = 15
    Private Const PagingServerImg As Integer = 16
    Private Const AppServerImg As Integer = 17
    Private Const SoftPageImg As Integer = 18
    Private Const GenericImg As Integer = 19
    Private Const NortelStnImg As Integer = 20
    Private Const NortelTrunkImg As Integer = 21
    Private Const CiscoImg As Integer = 22
    Private Const DigitalClockImg As Integer = 23
    Private Const AnalogClockImg As Integer = 24
    Private Const VCSSysImg As Integer = 25
    Private Const TBGatewayImg As Integer = 26
    Private Const BoxPurpleImg As Integer = 27
    Private Const VEMImg As Integer = 28
    Private Const ELaunchImg As Integer = 29
    Private Const SignImg As Integer = 30
    Private Const RouterImg As Integer = 31
    Private Const MasterClockImg As Integer = 32
    Private Const MailImg As Integer = 33
    Private Const EmergTowerImg As Integer = 34
    Private Const VCSAdminImg As Integer = 35
    Private Const SignSpkrImg As Integer = 36
    Private Const VideoImg As Integer = 37
    Private Const VCSExpImg As Integer = 38
    Private Const SerialImg As Integer = 39
    Private Const StrobeImg As Integer = 40
    Private Const StnPgCtlImg As Integer = 41
    Private Const VAlertImg As Integer = 42
    Private Const SipCtlImg As Integer = 43
    Private Const IPConsoleImg As Integer = 44
    Private Const RCAImg As Integer = 45
    Private Const TLIImg As Integer = 46
    ''' <summary>
    ''' Holds the highest node image index, so any constant added after TLIImg must also become the
    ''' value here. The constants above run from 0 to 46 with no gaps or repeats, which is 47 values
    ''' in all.
    ''' </summary>
    Private Const LAST_NODE_IMAGE As Integer = TLIImg

    Private Const BOX_PREFIX As String = "B"
    Private Const DEVICE_PREFIX As String = "D"
    Private Const SUBNET_PREFIX As String = "S"
    Private Const MISC_KEY As String = "MISC"
    Private Const COUNT_NODE_KEY As String = "CountNode"

#End Region

#Region "Rendering Members"

    Private Const DEF_SPLIT_DISTANCE As Integer = 250
    Private Const MIN_LEGEND_HEIGHT As Integer = 210
    Private Const TAB_ERROR_IMAGE As Integer = 0
    Private Const TAB_INFO_IMAGE As Integer = 1
    Private Const JOB_ICON_LARGE As Integer = 0
    Private Const JOB_ICON_SMALL As Integer = 1
    Private ReadOnly DEFAULT_TAB_PADDING As Point

    ''' <summary>
    ''' As Color structures these start as Color.Empty until they are assigned.
    ''' </summary>
    Private ColorUnverified As Color
    Private ColorVerified As Color

#End Region

#Region "Resize Members"

    ''' <summary>
    ''' Each Boolean field in this class starts False, and each String starts Nothing, until code
    ''' sets it.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    Private m_CurrNodeKey As String
    Private m_CurrentForm As Form

    Private m_TreeNodes As NodeTracker
    Private m_ListTracker As clsListItemTracker

    Private m_FormTracker As clsFormTracker

    ' The collection of images on the tab control
    Private m_TabImages As ImageList
    Private m_NodeImages As ImageList

    Private m_RenderHC As Boolean
    ''' <summary>
    ''' Created in the constructor before InitializeComponent, so it is never Nothing once the form
    ''' exists.
    ''' </summary>
    Private m_RenderLock As Object

    Private m_Scaler As GuiScaler

    Private m_LastLocalIP As String
    Private m_ViewSubnets As Boolean

    ''' <summary>
    ''' All five flags start False, so a new form begins with no pending changes, updates, resets,
    ''' saves or conflicts recorded.
    ''' </summary>
    Private m_ChangesPending As Boolean
    Private m_UpdateRequired As Boolean
    Private m_ResetRequired As Boolean
    Private m_SaveRequired As Boolean
    Private m_ConflictsExist As Boolean
    Private m_SnapshotFile As String
    Private m_SnapshotVers As String
    ''' <summary>
    ''' Starts at the enumeration's zero value until a snapshot provider is stored.
    ''' </summary>
    Private m_SnapshotProvider As VoipDataAccess.DataCommon.DataProviders

    ''' <summary>
    ''' HashSet(Of String) uses case-sensitive comparison by default, so the same MAC written in
    ''' upper and lower case would count as two entries; all three sets are Nothing until created.
    ''' </summary>
    Private m_SelectScanMacs As HashSet(Of String)
    Private m_SelectUpdateMacs As HashSet(Of String)
    Private m_SelectResetMacs As HashSet(Of String)

    ''' <summary>
    ''' Nothing until a subnet list is stored here.
    ''' </summary>
    Private m_SubnetLookup As List(Of VoipDataAccess.DataItems.dbSubnet)

#End Region

End Class
