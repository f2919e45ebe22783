Option Explicit On

Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Nortavio.Common

Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo

Partial Friend Class frmSystemProps

#Region "Private Constants"
    Private Const ALLOW_EMERG_GROUP As Boolean = False     'Allow access emergency group
    Private Const ALLOW_SIGN_GROUP As Boolean = False      'Allow access signalling group
    Private Const ALLOW_LCD_TIME_FORMAT As Boolean = False  'Prototype, this field is never visible in GUI - for now

#End Region

#Region "Private Variables"

    Private m_MacNum As String
    Private m_DevType As Integer
    Private m_HasIOCode As Boolean
    ''' <summary>
    ''' Starts at ProgramLevel until a different type is assigned.
    ''' </summary>
    Private m_PropType As PropTypes = PropTypes.ProgramLevel
    Private m_GroupBoxTop As Integer

    Private m_Scaler As New GuiScaler
    Private m_AppServerAddr As String = ""

    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' Dim at class level is Private, like the fields above.
    ''' </summary>
    Dim m_IgnoreClicks As Boolean

#End Region

    ''' <summary>
    ''' Because this constructor replaces the default one, it must call InitializeComponent itself,
    ''' or none of the designer controls are created.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
