#Region " Imports "

Imports Nortavio.Common
Imports VoipDeviceInfo
Imports VoipDataAccess

#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTime
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base form release its handle and child controls even if
        ' disposing the component container throws.
        Try
            ' components stays Nothing unless the designer code created a container, so it is
            ' checked before use. disposing is False on the finalizer path, where other managed
            ' objects must not be touched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cboNtpOrder As System.Windows.Forms.ComboBox
    Friend WithEvents dgServers As System.Windows.Forms.DataGridView
    Friend WithEvents colServer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PanelRate As System.Windows.Forms.Panel
    Friend WithEvents PanelMethod As System.Windows.Forms.Panel
    Friend WithEvents cboNTPSynchInt As System.Windows.Forms.ComboBox
    Friend WithEvents chkNTPCorrect As System.Windows.Forms.CheckBox
    Friend WithEvents PanelDSTDates As System.Windows.Forms.Panel
    Friend WithEvents dtpStopTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents cboStopMonth As System.Windows.Forms.ComboBox
    Friend WithEvents cboStopDay As System.Windows.Forms.ComboBox
    Friend WithEvents cboStopWeek As System.Windows.Forms.ComboBox
    Friend WithEvents lblDSTStop As System.Windows.Forms.Label
    Friend WithEvents dtpStartTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents cboStartMonth As System.Windows.Forms.ComboBox
    Friend WithEvents cboStartDay As System.Windows.Forms.ComboBox
    Friend WithEvents cboStartWeek As System.Windows.Forms.ComboBox
    Friend WithEvents lblDSTStart As System.Windows.Forms.Label
    Friend WithEvents PanelButtons As System.Windows.Forms.Panel
    Friend WithEvents pbServerWarn As System.Windows.Forms.PictureBox
    Friend WithEvents cmdTimeZone As System.Windows.Forms.Button
    Friend WithEvents PanelExtraCmds As System.Windows.Forms.FlowLayoutPanel

#Region " Constants "

    ''' <summary>
    ''' Being a Const, this is fixed at compile time and cannot be switched at run time.
    ''' </summary>
    Private Const OUTPUT_POSIX As Boolean = False   ' should check in as False so user can enter description

    Private Const NO_FORMAT As Integer = -1
    Private Const CLOCK_PREFIX As String = "CF"
    Private Const TIME_ZONE_WIDTH As Integer = 400
    Private Const MULTI_NTP_SERVER_COUNT As Integer = 3

#End Region

#Region " Member Variables "

    Private m_MacNum As String
    Private m_DevType As Integer
    Private m_VersObj As Version

    ' tracks device property type
    Private m_PropType As DeviceEnums.PropTypes
    Private m_TimeLevel As DeviceEnums.TimeLevels

    ' tracks time signals source
    Private m_ICTime As Boolean

    ' tracks device attributes
    Private m_HasMultiNtp As Boolean
    Private m_HasNtpOrder As Boolean
    Private m_ShowClockColor As Boolean
    Private m_ShowClockFormat As Boolean
    Private m_Show24Hour As Boolean
    Private m_ShowRateValues As Boolean
    Private m_PosixAllowed As Boolean
    Private m_PosixSupport As Boolean

    ' always show all clockface formatting options
    Private m_ShowAllClocks As Boolean
    Private m_CheckForServer As Boolean

    Private m_MaxBrightAllowed As Integer
    Private m_NtpCorrectType As DeviceEnums.NtpCorrectTypes
    Private m_CurrFormat As DeviceEnums.ClockFormats
    ''' <summary>
    ''' Nothing on an enum field means its zero member value, not a null reference. These fields are
    ''' never empty, and comparing them with = Nothing tests for zero.
    ''' </summary>
    Private m_AddrStyle As DeviceEnums.AddrStyles = Nothing
    Private m_DefaultNtpOrder As DeviceEnums.NtpOrders = Nothing

    ' tracks number of times an old version of the device's firmware is
    ' used to reformat clock output on gui and can tell device won't support format.
    Private m_MissingOffset As Integer

    Private m_OrigFormHeight As Integer
    Private m_OrigGroupHeight As Integer
    Private m_OrigPanelHeight As Integer

    ' used to ID control being edited
    Private m_EditCtrl As Control = Nothing

    ' private member vars for to handle DPI awareness
    Private m_Scaler As New GuiScaler
    Private m_ListTracker As clsListItemTracker

    ' contains clock info from this device
    Private m_ClockInfo As List(Of ClockFormatInfo)

    ' set if clock format info changes on this window
    Private m_InfoChanged As Boolean
    Private m_IgnoreClicks As Boolean

#End Region

    ''' <summary>
    ''' InitializeComponent must run before anything touches a control. Every control field stays
    ''' Nothing until it is assigned here, and only then are the Handles-clause event handlers
    ''' attached.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
