''' <summary>
''' Carries a progress message and a percentage for progress events.
''' </summary>
Friend Class ProgressEventArgs
    Inherits EventArgs

    Private m_ProgressText As String = ""
    Private m_ProgressVal As Integer = 0

    Sub New(ByVal ProgText As String, ByVal ProgVal As Integer)
        ' Create an event with a progress text value and an progress value.
        ' Pass an empty string and 0 value if you are just updating the progress bar, or an
        ' empty string if you are just updating the text

        Try
            ' Values are assigned through the properties so the constructor also gets the range
            ' clamp.
            ProgressText = ProgText
            ProgressVal = ProgVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Property ProgressText() As String
        'text to be shown in the progress bar
        Get
            ProgressText = m_ProgressText
        End Get
        Set(ByVal Value As String)
            m_ProgressText = Value
        End Set

    End Property

    ''' <summary>
    ''' Values outside 0 to 100 are clamped rather than rejected. For example, 150 is stored as 100
    ''' and -5 is stored as 0.
    ''' </summary>
    Property ProgressVal() As Integer
        Get
            ProgressVal = m_ProgressVal
        End Get
        Set(ByVal Value As Integer)
            'value must be between 0 and 100
            If Value < 0 Then
                m_ProgressVal = 0
            ElseIf Value > 100 Then
                m_ProgressVal = 100
            Else
                m_ProgressVal = Value
            End If
        End Set

    End Property

End Class
