' Declares a Windows Forms dialog's state: layout constants, saved control positions and widths,
' last-used selections, feature flags and device context. The constructor raises m_IgnoreClicks
' while the designer builds the controls. Dispose releases the designer's component container and
' then runs the base form's cleanup.
Imports System.ComponentModel
Imports VoipShell
Imports VoipDataAccess
Imports VoipDeviceInfo
Imports Nortavio.Common
Imports VoipSearch

Partial Friend Class frmChannels
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'constants to define the panel sizes/locations
    Const NO_CARD As Integer = -1
    ''' <summary>
    ''' Like NO_CARD, -1 marks "none", which keeps it apart from any zero or positive number.
    ''' </summary>
    Const NO_CHANNEL As Integer = -1
    Const MAIN_NORM_TOP As Integer = 14
    Const REDUCED_TB_VOLUME As Integer = -28
    ''' <summary>
    ''' These position and width fields start at 0 and hold no layout until other code assigns them.
    ''' </summary>
    Private m_CheckLeft1 As Integer = 0
    Private m_CheckLeft2 As Integer = 0
    Private m_CheckLeft3 As Integer = 0
    Private m_InitCmdTop As Integer = 0
    Private m_InitCardTop As Integer = 0
    Private m_InitMainTop As Integer = 0
    Private m_InitCtrlTop As Integer = 0
    Private m_InitModeTop As Integer = 0
    Private m_InitFwdWidth As Integer = 0
    Private m_InitCodecWidth As Integer = 0
    Private m_InitRingsLeft As Integer = 0
    Private m_ShortVolWidth As Integer = 0
    Private m_LongVolWidth As Integer = 0
    Private m_ShortVolValueLeft As Integer = 0
    Private m_LongVolValueLeft As Integer = 0
    ''' <summary>
    ''' Starts at the NO_CARD sentinel, so an unset card number differs from a real value of 0.
    ''' </summary>
    Private m_InitCardNum As Integer = NO_CARD
    Private m_InitPortNum As Integer = 0
    'static to hold last used values
    Private Shared m_LastMacNum As String = ""
    ''' <summary>
    ''' Shared fields belong to the class, not an instance, so their values outlive one form and
    ''' every instance in the process sees them.
    ''' </summary>
    Private Shared m_LastCardNum As Integer = 0
    Private Shared m_LastPortNum As Integer = 0
    ''' <summary>
    ''' Unlike the Shared fields above, these instance fields start empty again with each new form.
    ''' </summary>
    Private m_LastCode As String = ""
    Private m_LastDesc As String = ""
    Private m_HasVPH As Boolean = False
    Private m_HideTB As Boolean = False
    Private m_ChannelMode As VoipDeviceInfo.DeviceEnums.ChannelModes
    Private m_PageOnlyChannel As Boolean = False
    Private m_AllowStealthMode As Boolean = False
    Private m_AuxInputLimits As Boolean = False
    Private m_UseHuntGroups As Boolean = False
    Private m_HasCallerID As Boolean = False
    Private m_HasSerialCards As Boolean = False
    Private m_HasLinkedInput As Boolean = False
    Private m_HasSupervise As Boolean = False
    Private m_HasPrivacyTone As Boolean = False
    Private m_HasPreAnnounce As Boolean = False
    Private m_HasCallStatus As Boolean = False
    Private m_HasAudioStatus As Boolean = False
    Private m_HasAutoDestLookup As Boolean = False
    Private m_UseAutoDestValues As Boolean = False
    Private m_VPHListsFilled As Boolean
    Private m_ConfigStyle As VoipDeviceInfo.DeviceEnums.InputConfigStyles
    Private m_InfoChanged As Boolean = False
    Private m_IgnoreClicks As Boolean = False
    Private m_RefreshAutoDest As Boolean = False
    Private m_MacNum As String = ""
    Private m_ChannelNum As Integer = 0
    Private m_DevType As Integer = -1
    Private m_FeatSet As FeatureSet = Nothing
    Private m_Scaler As New GuiScaler
    Private m_CardInfo As Dictionary(Of Integer, VoipDeviceInfo.VCSDevice.CardItem) = Nothing

    Public Sub New()
        'This call is required by the Windows Form Designer.
        m_IgnoreClicks = True
        InitializeComponent()
        ' Code that reads the flag while InitializeComponent sets initial control values sees
        ' True. Clearing it here means events raised afterwards see False.
        m_IgnoreClicks = False
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit Dispose, not when called from a
        ' finalizer.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
