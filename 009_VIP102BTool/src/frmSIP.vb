' Declares part of a Windows Forms dialog, holding shared last-used values that outlive any one
' instance plus per-instance layout offsets and current entries; the constructor wraps designer
' initialization in a click-ignore flag, and disposal releases the designer's component container.
Imports System.Drawing.Text
Imports Nortavio.IPconfig
Imports Nortavio.Network
Imports Nortavio.Common
Imports Nortavio.VoipStationUtilities

Partial Friend Class frmSIP
    Inherits System.Windows.Forms.Form

#Region " Private Constants "
    ''' <summary>
    ''' Shared, so these values persist across every instance of the form, unlike the per-instance
    ''' fields below.
    ''' </summary>
    Private Shared m_LastMacNum As String = ""
    Private Shared m_LastChannel As Integer = 0
#End Region

#Region " Private Variables "

    Private m_InitCmdTop As Integer = 0
    Private m_InitMainTop As Integer = 0
    Private m_InitModeTop As Integer = 0
    Private m_InitRealmWidth As Integer = 0
    Private m_InitCallFwdLeft As Integer = 0

    Private m_LastDesc As String = ""
    Private m_LastPhoneNum As String = ""

    Private m_CurrPhoneNum As String = ""
    Private m_CurrProxyAddr As String = ""
    Private m_CurrDescription As String = ""

    Private m_MissingBusyIndex As Integer = -1

    Private m_Scaler As New GuiScaler

#End Region

    Public Sub New()
        MyBase.New()

        ' Raised before InitializeComponent and cleared after, so handlers checking it can skip
        ' events raised while controls are being built.
        m_IgnoreClicks = True

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        m_IgnoreClicks = False
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on explicit disposal, not on the finalizer path.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
