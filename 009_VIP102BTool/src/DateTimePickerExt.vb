''' <summary>
''' Subclasses DateTimePicker so its drop-down month calendar can hide the Today label and circle.
''' The style bits are applied only in OnHandleCreated, so HideToday must be set before the window
''' handle exists; changing it later has no effect until the handle is recreated.
''' </summary>
Friend Class DateTimePickerExt : Inherits DateTimePicker

#Region "Constants"
    Private Const DTM_FIRST As Int32 = &H1000
    Private Const DTM_SETMCSTYLE As Int32 = DTM_FIRST + 11
    Private Const DTM_GETMCSTYLE As Int32 = DTM_FIRST + 12
    Private Const MCS_NOTODAYCIRCLE As Int32 = &H8
    Private Const MCS_NOTODAY As Int32 = &H10
#End Region

#Region "WinAPI Functions"
    Private Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As System.IntPtr, ByVal Msg As Int32, ByVal wParam As Int32, ByVal lParam As System.IntPtr) As System.IntPtr
#End Region

#Region "Variables"
    Private _HideToday As Boolean
#End Region

#Region "Constructor"
    Public Sub New()
        HideToday = False
        InitializeComponent()
    End Sub
#End Region

#Region "Properties"
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.DefaultValue(False), System.ComponentModel.Description("Whether the Today field should be hidden.  Must be set at design time.")> _
    Public Property HideToday() As Boolean
        Get
            Return _HideToday
        End Get
        Set(ByVal value As Boolean)
            _HideToday = value
        End Set
    End Property
#End Region

#Region "Overrides"
    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        Try
            If HideToday Then
                ' Reads the calendar's current style first so that OR-ing in the two bits keeps
                ' every other style already set.
                Dim flag As Int32 = CInt(SendMessage(Me.Handle, DTM_GETMCSTYLE, 0, System.IntPtr.Zero))
                flag = flag Or MCS_NOTODAY Or MCS_NOTODAYCIRCLE
                SendMessage(Me.Handle, DTM_SETMCSTYLE, 0, CType(flag, System.IntPtr))
            End If
        Catch ex As System.Exception
        Finally
            ' Placed in Finally so the base handler, and with it the HandleCreated event, still
            ' runs even if SendMessage throws.
            MyBase.OnHandleCreated(e)
        End Try
    End Sub
#End Region

End Class
