' Counts finished work items against a total and shows the percentage on a WinForms progress bar
' and an optional label. It redraws only when the percentage has moved by at least the refresh
' frequency. Callers set the total with Initialize, report work through Increment or SetDoneCount,
' and may finish with SetComplete or restart with Reset. The counters are shared under one lock,
' and every display change ends in UpdateItemProgress, which hands off to the bar's UI thread when
' called from another thread.
Imports System.Windows.Forms

Friend Class ProgressTracker

    Public Sub New(ProgBar As ProgressBar, ProgLabel As Label)
        Try
            m_Bar = ProgBar
            m_Label = ProgLabel

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Const DEFAULT_ITEMS As Long = 1
    Private Const DEFAULT_FREQUENCY As Integer = 1

    Private m_Bar As ProgressBar = Nothing

    Private m_Label As Label = Nothing

    Private m_Lock As New Object()

    Private m_DoneCount As Long = 0
    ''' <summary>
    ''' Done count at the last redraw, so AttemptRefresh can measure how far the percentage has
    ''' moved since then.
    ''' </summary>
    Private m_RefreshCount As Long = 0
    ''' <summary>
    ''' Initialize raises any total below one to one.
    ''' </summary>
    Private m_NumItems As Long = DEFAULT_ITEMS

    Private m_Frequency As Integer = DEFAULT_FREQUENCY

    Public ReadOnly Property DoneCount() As Long
        Get
            Return m_DoneCount
        End Get
    End Property

    Public Property Frequency() As Integer
        Get
            Return m_Frequency
        End Get
        Set(value As Integer)
            ' Clamps to the range 1 to 100, so 0 becomes 1 and 250 becomes 100.
            If m_Frequency <> value Then
                If value < DEFAULT_FREQUENCY Then
                    m_Frequency = DEFAULT_FREQUENCY
                ElseIf value > 100 Then
                    m_Frequency = 100
                Else
                    m_Frequency = value
                End If
            End If
        End Set
    End Property

    Public Sub Initialize(NumItems As Long)
        Try
            Initialize(NumItems, m_Frequency)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Public Sub Initialize(NumItems As Long, RefreshFrequency As Integer)
        Try
            SyncLock m_Lock
                m_DoneCount = 0
                m_RefreshCount = 0
                m_NumItems = If(NumItems >= DEFAULT_ITEMS, NumItems, DEFAULT_ITEMS)

                ' Set through the property so the requested frequency is clamped.
                Me.Frequency = RefreshFrequency

                UpdateItemProgress(0)

            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Public Sub Increment()
        Try
            SyncLock m_Lock
                ' Calls past the total are ignored, so the percentage never goes above 100.
                If m_DoneCount < m_NumItems Then
                    m_DoneCount += 1
                    AttemptRefresh()
                End If
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Public Sub Reset()
        Try
            SyncLock m_Lock
                m_DoneCount = 0
                m_RefreshCount = 0
                UpdateItemProgress(0)
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Public Sub SetComplete()
        Try
            SyncLock m_Lock
                m_DoneCount = m_NumItems
                ' Matching the refresh count to the done count leaves no gap for a later
                ' AttemptRefresh to redraw.
                m_RefreshCount = m_NumItems
                UpdateItemProgress(100)
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Public Sub SetDoneCount(count As Long)
        Try
            SyncLock m_Lock
                ' A count outside 0 to the total is dropped with no display change.
                If count >= 0 And count <= m_NumItems Then
                    m_DoneCount = count
                    AttemptRefresh()
                End If
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub AttemptRefresh()
        Try
            Dim DonePerc As Integer = GetPercentDone(m_DoneCount, m_NumItems)
            Dim RefreshPerc As Integer = GetPercentDone(m_RefreshCount, m_NumItems)
            ' Redraws when the gap reaches the frequency, when the count has moved backwards
            ' through SetDoneCount, or at 100. With frequency 5 and 200 items, last drawn at 10
            ' items (5%): 19 items gives 9%, a gap of 4, so no redraw; 20 items gives 10%, so it
            ' redraws.
            If DonePerc - RefreshPerc >= Frequency Or DonePerc < RefreshPerc Or DonePerc = 100 Then
                m_RefreshCount = m_DoneCount
                UpdateItemProgress(DonePerc)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Function GetPercentDone(count As Long, total As Long) As Integer
        Dim PercentDone As Integer = 0
        If total > 0 Then
            If count >= total Then
                PercentDone = 100
            Else
                ' Int truncates, so 2 of 3 items gives 66, not 67.
                PercentDone = Int(count / total * 100)
            End If
        End If
        Return PercentDone
    End Function

    Private Delegate Sub UpdateItemProgressDelegate(PercentDone As Integer)

    Private Sub UpdateItemProgress(PercentDone As Integer)
        Try
            If PercentDone >= 0 And PercentDone <= 100 Then
                If m_Bar.InvokeRequired Then
                    ' BeginInvoke queues this same method on the bar's UI thread and returns
                    ' without waiting for it to run.
                    m_Bar.BeginInvoke(New UpdateItemProgressDelegate(AddressOf UpdateItemProgress), PercentDone)
                Else
                    Dim TotalRange As Integer = m_Bar.Maximum - m_Bar.Minimum
                    ' Scales the percentage onto the bar's own range: Minimum 0 and Maximum 50 at
                    ' 66% gives 33.
                    Dim PartialRange As Integer = Int(PercentDone / 100 * TotalRange)
                    Dim NewVal As Integer = m_Bar.Minimum + PartialRange
                    ' Clamping keeps Value within the bar's limits, which it requires.
                    If NewVal < m_Bar.Minimum Then
                        NewVal = m_Bar.Minimum
                    End If
                    If NewVal > m_Bar.Maximum Then
                        NewVal = m_Bar.Maximum
                    End If
                    m_Bar.Value = NewVal

                    If m_Label IsNot Nothing Then
                        m_Label.Text = String.Format("{0} %", PercentDone)
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

End Class
