' Carries a progress message and a completion percentage, held within 0 to 100, as event data for
' classes that raise the ProgressMade event declared by IProgressEvent.
Option Explicit On
Option Strict On
Public Class ProgressArgs
    Inherits EventArgs

    Private m_TextMessage As String = ""
    Private m_PercentDone As Integer = 0

    ' Class constructor initializes the ProgressArgs class type properties.
    Public Sub New(str As String, value As Integer)
        MyBase.New()
        Try
            TextMessage = str
            ' Assigned through the property rather than the field, so the same clamping applies to
            ' constructor input.
            PercentDone = value
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Property TextMessage() As String
        Get
            Return m_TextMessage
        End Get
        Set(value As String)
            m_TextMessage = value
        End Set
    End Property

    Public Property PercentDone() As Integer
        Get
            Return m_PercentDone
        End Get
        Set(value As Integer)
            ' Out-of-range input is clamped rather than rejected, so 150 is stored as 100 and -5
            ' as 0.
            If value < 0 Then
                m_PercentDone = 0
            ElseIf value > 100 Then
                m_PercentDone = 100
            Else
                m_PercentDone = value
            End If
        End Set
    End Property
End Class

Public Interface IProgressEvent
    Event ProgressMade(sender As Object, e As ProgressArgs)
End Interface
