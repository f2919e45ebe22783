' Holds the designer-managed part of a Windows Forms volume dialog: its child controls, its
' disposal override, and the fields, constants and properties that the rest of the form works
' from. The constants fix list-view sub-item indexes, image indexes, text flags, retry and timing
' values, and status colours. The fields include separate lock objects, wait handles and thread
' slots, records of the active and pending command, and sets and maps keyed by MAC text. Two
' shared fields keep their values across every instance of the form.
Imports System.Threading
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.VolParsInfo
Imports ADTESDeviceInfo

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmVolume
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The inline If only checks that components is not Nothing; without this guard a form
            ' that never created a components container would throw when disposed.
            If disposing AndAlso If(components Is Nothing, False, True) Then
                components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base form is still disposed even if disposing the
            ' components container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PanelExtRec As System.Windows.Forms.Panel
    Friend WithEvents cmdExtRecSet As System.Windows.Forms.Button
    Friend WithEvents tbExtRec As System.Windows.Forms.TrackBar
    Friend WithEvents lblExtRec As System.Windows.Forms.Label
    Friend WithEvents lblExtRecValue As System.Windows.Forms.Label
    Friend WithEvents PanelExtXmt As System.Windows.Forms.Panel
    Friend WithEvents cmdExtXmtSet As System.Windows.Forms.Button
    Friend WithEvents tbExtXmt As System.Windows.Forms.TrackBar
    Friend WithEvents lblExtXmt As System.Windows.Forms.Label
    Friend WithEvents lblExtXmtValue As System.Windows.Forms.Label
    Friend WithEvents TimerHover As System.Windows.Forms.Timer

    '****************************************************************************************
    Private myUDPComm As VoipComm.clsUDPComm = Nothing

    Private m_RealTimeAvail As Boolean = False

    Private m_SelMode As SelectModes = SelectModes.SelSingle

    '******************************************
    Private m_ListLock As New Object
    ''' <summary>
    ''' Each lock is a separate object, so code holding one does not block code holding another;
    ''' every access to the state a lock guards must take that same object, or the lock has no
    ''' effect.
    ''' </summary>
    Private m_ActiveLock As New Object
    Private m_PendingLock As New Object
    Private m_SampleLock As New Object

    Private m_AllowStatusHover As Boolean = False
    Private m_SingleChecked As Boolean = False

    Private m_InfoChanged As Boolean = False
    Private m_IgnoreClicks As Boolean = False

    Private m_SampleForm As frmSamplePage = Nothing

    Private m_ListSorter As clsListViewSorter = Nothing

    Private m_AnyInput As Boolean
    Private m_AnyOutput As Boolean
    Private m_AnyPage As Boolean
    Private m_AnyExtRec As Boolean
    Private m_AnyExtXmt As Boolean
    Private m_AllGlobalPage As Boolean
    '**************************************************************
    Private m_Scaler As New GuiScaler

    ''' <summary>
    ''' List-view sub-item indexes run from 11 to 26; code that reads or writes these columns should
    ''' use these constants so every access stays matched to the column layout.
    ''' </summary>
    Private Const ColMac As Integer = 11
    Private Const ColType As Integer = 12
    Private Const ColIPAddr As Integer = 13
    Private Const ColInputOrig As Integer = 14
    Private Const ColOutputOrig As Integer = 15
    Private Const ColPageOrig As Integer = 16
    Private Const ColExtRecOrig As Integer = 17
    Private Const ColExtXmtOrig As Integer = 18
    Private Const ColModified As Integer = 19
    Private Const ColFinalized As Integer = 20
    Private Const ColAllowInput As Integer = 21
    Private Const ColAllowOutput As Integer = 22
    Private Const ColAllowPage As Integer = 23
    Private Const ColAllowExtRec As Integer = 24
    Private Const ColAllowExtXmt As Integer = 25
    Private Const ColGlobalPageVol As Integer = 26

    '******************************************
    Private Const IMG_NONE As Integer = 0
    Private Const IMG_REAL As Integer = 1
    Private Const IMG_CHECKED As Integer = 2
    '******************************************
    Private Const STR_TRUE As String = "1"
    Private Const STR_FALSE As String = "0"

    Private Const DEF_VOL_COLUMN_WIDTH As Integer = 60

    Private Const MAX_NUM_ATTEMPTS As Integer = 5
    Private Const RESEND_TIME As Integer = 1200
    Private Const STOP_THREAD_DELAY As Integer = 2000

    Private Const DEFAULT_INCREMENT As Integer = 3
    Private Const HOVER_TIME As Integer = 100

    Private Const CMD_TIME_SLIDER As Integer = 1000

#Region "Status Colors"

    ''' <summary>
    ''' Declared ReadOnly rather than Const because Color is a structure, and Visual Basic does not
    ''' allow structure values in a Const.
    ''' </summary>
    Private ReadOnly CHANGE_COLOR As Color = Color.Gainsboro
    Private ReadOnly FAILURE_COLOR As Color = Color.Salmon

    Private ReadOnly STATUS_FORE_COLOR As Color = Color.Black
    Private ReadOnly STATUS_COLOR_UNCHANGED As Color = Color.White
    Private ReadOnly STATUS_COLOR_WORKING As Color = Color.LightSkyBlue
    Private ReadOnly STATUS_COLOR_ADJ_PENDING As Color = Color.Orange
    Private ReadOnly STATUS_COLOR_ADJ_ACTIVE As Color = Color.Yellow
    Private ReadOnly STATUS_COLOR_FINAL_PENDING As Color = Color.Orchid
    Private ReadOnly STATUS_COLOR_FINAL_COMPLETE As Color = Color.PaleGreen

#End Region

    '***************************************************************
    Private m_ActiveMessage As Integer = 0
    Private m_ActiveCommand As CmdTypes = CmdTypes.None
    Private m_PendingCommand As CmdTypes = CmdTypes.None
    Private m_PendingParams As VoipComm.VolumeParams
    Private m_LastPending As CmdTypes = CmdTypes.None

    Private m_AnyFailed As Boolean = False
    Private m_AnyDataSaved As Boolean = False

    Private m_Closing As Boolean
    ''' <summary>
    ''' A ManualResetEvent stays signalled after Set until it is reset, so every thread waiting on
    ''' it is released.
    ''' </summary>
    Private m_ClosingSignal As ManualResetEvent

    Private m_thdForSend As Thread = Nothing
    Private m_thdForClose As Thread = Nothing
    Private m_thdForPending As Thread = Nothing

    ''' <summary>
    ''' Each AutoResetEvent releases a single waiting thread and then resets itself. All three start
    ''' as Nothing and must be created before any wait or Set.
    ''' </summary>
    Private m_SendSignal As AutoResetEvent = Nothing
    Private m_DoneSignal As AutoResetEvent = Nothing
    Private m_PendingSignal As AutoResetEvent = Nothing

    Private m_ListTracker As clsListItemTracker = Nothing

    ''' <summary>
    ''' Both sets use the default string comparer, which is case-sensitive, so the same MAC written
    ''' in different letter case counts as two entries. Adding a MAC that is already present leaves
    ''' the set unchanged.
    ''' </summary>
    Private m_ActiveMacs As HashSet(Of String) = Nothing
    Private m_WorkingMacs As HashSet(Of String) = Nothing

    ''' <summary>
    ''' Indexing either dictionary with a missing key throws KeyNotFoundException; use TryGetValue
    ''' or ContainsKey when the key may be absent.
    ''' </summary>
    Private m_ActiveKeys As Dictionary(Of String, String) = Nothing
    Private m_VolCommands As Dictionary(Of String, clsVolCommand) = Nothing

    Private m_SingleOnly As Boolean = False
    Private m_SingleDevice As Boolean = False

    'Values to set when a new device is added to the listview
    Private _SingleMac As String = ""
    Private _SingleChannel As Integer = -1
    ''' <summary>
    ''' The setter stores any string unchecked, including Nothing.
    ''' </summary>
    Public Property SingleMac() As String
        Get
            Return _SingleMac
        End Get
        Set(ByVal value As String)
            _SingleMac = value
        End Set
    End Property
    Public Property SingleChannel() As Integer
        Get
            Return _SingleChannel
        End Get
        Set(ByVal value As Integer)
            _SingleChannel = value
        End Set
    End Property

    ''' <summary>
    ''' Shared, so this value carries over from one instance of the form to the next for the life of
    ''' the process. With no initializer it starts at 0, not DEFAULT_INCREMENT.
    ''' </summary>
    Private Shared m_LastIncrement As Integer

    ''' <summary>
    ''' Shared, with no initializer, so it stays Nothing until some code assigns a set; calling a
    ''' member on it before that throws NullReferenceException.
    ''' </summary>
    Private Shared m_LastStepTypes As HashSet(Of VolumeTypes)

End Class
