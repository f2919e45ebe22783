''' <summary>
''' Shows a message in rich text box rtb1 with an optional caption. Load copies MessageString and
''' MessageTitle into the form, so set them before showing it. SetTextMessage updates the stored
''' string and rtb1 together, so it also works after the form is shown.
''' </summary>
Friend Class frmTextMessage
    Dim m_MessageString As String = ""
    Dim m_MessageTitle As String = ""
#Region " Constructor "
    Sub New()
        InitializeComponent()
    End Sub
#End Region

    Private Sub frmTextMessage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            rtb1.Text = m_MessageString
            ' An empty title keeps the existing caption.
            If Len(m_MessageTitle) > 0 Then Me.Text = m_MessageTitle
        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
        End Try
    End Sub

#Region " Properties "
    Public Property MessageString() As String
        Get
            Return m_MessageString
        End Get
        Set(ByVal Value As String)
            ' Setting this after Load leaves rtb1 unchanged.
            m_MessageString = Value
        End Set
    End Property
    Public Property MessageTitle() As String
        Get
            Return m_MessageTitle
        End Get
        Set(ByVal Value As String)
            m_MessageTitle = Value
        End Set
    End Property
#End Region

#Region " Methods "
    Public Sub SetTextMessage(ByVal TextMsg As String)
        Try
            m_MessageString = TextMsg
            rtb1.Text = TextMsg

        Catch Ex As Exception
            Trace.WriteLine(Ex.ToString)
        End Try
    End Sub
#End Region
End Class
