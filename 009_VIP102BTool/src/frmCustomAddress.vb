' Dialog for editing a multicast address and network port pair. The caller sets MulticastAddress
' and NetworkPort before showing it, and Load copies them into the text boxes and then clears both
' fields. As a result, the properties hold values afterwards only if OK writes them back; a
' cancelled or closed dialog reports an empty address and port 0. OK validates the address first
' and then the port, normalizes each, and stores them only when both pass.
Option Explicit On

Imports System.Threading.Timer
Imports Nortavio.Common.CommonFuncs
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport

Friend Class frmCustomAddress

    Inherits System.Windows.Forms.Form

#Region " Global Variables "

    Private m_MulticastAddress As String = ""
    Private m_NetworkPort As Integer = 0

#End Region

#Region " Form Load/Unload/Resize Events "

    Private Sub frmCustomAddress_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.Network
            txtAddress.Text = m_MulticastAddress
            ' A port of 0 or less shows an empty box rather than "0".
            txtPort.Text = IIf(m_NetworkPort > 0, m_NetworkPort, "")
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Clearing happens in Finally, so it also runs when filling the controls throws.
            m_MulticastAddress = ""
            m_NetworkPort = 0
        End Try
    End Sub

#End Region

#Region " Control Properties "

    Public Property MulticastAddress() As String
        Get
            Return m_MulticastAddress
        End Get
        Set(ByVal Value As String)
            m_MulticastAddress = Value
        End Set
    End Property

    Public Property NetworkPort() As Integer
        Get
            Return m_NetworkPort
        End Get
        Set(ByVal Value As Integer)
            m_NetworkPort = Value
        End Set
    End Property

#End Region

#Region " Control Events "

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.MulticastAddress = ""
            Me.NetworkPort = 0
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Dim AllValid As Boolean = True
            Dim Address As String
            Dim PortNum As Integer
            Dim PortText As String

            Address = Trim(txtAddress.Text)
            PortText = Trim(txtPort.Text)

            ' The checks stop at the first failure, so only one message box appears and focus goes
            ' to the first bad field.
            If AllValid Then
                If Not ValidMulticast(Address) Then
                    AllValid = False
                    MsgBox("A valid Multicast Address is required.", MsgBoxStyle.Exclamation, "Invalid Address")
                    txtAddress.Focus()
                Else
                    ' The address normalized by FixIP is written back so the box shows the stored
                    ' form.
                    Address = FixIP(Address)
                    txtAddress.Text = Address
                End If
            End If

            If AllValid Then
                If Not ValidPort(PortText) Then
                    AllValid = False
                    MsgBox("The Network Port must be a valid number between " & PORT_MIN & " and " & PORT_MAX & ".", MsgBoxStyle.Exclamation, "Invalid Port")
                    txtPort.Focus()
                Else
                    ' Val converts the accepted text, so an entry such as 0080 would be stored and
                    ' shown as 80.
                    PortNum = Val(PortText)
                    txtPort.Text = PortNum
                End If
            End If

            If AllValid Then
                ' Setting DialogResult closes a modally shown form; when a check fails it stays
                ' unset, so the dialog remains open for correction.
                Me.MulticastAddress = Address
                Me.NetworkPort = PortNum
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

End Class
