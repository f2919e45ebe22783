' Holds event arguments and settings for paged text messages. Progress arguments carry a position
' and a total in seconds. Repeat arguments carry a non-negative countdown and format it as minutes
' and seconds. TextPageArea describes one area's type, color, font, mode and text.
' TextPageSettings groups these areas under a layout and reports how many areas that layout needs
' and whether the page runs on a count or a timer.
Namespace VoipComm
Friend Class PageProgressArgs
    Inherits EventArgs
    Property Position As Integer
    Property TotalSecs As Integer

    Sub New()

    End Sub

    Sub New(Pos As Integer, Total As Integer)
        Position = Pos
        TotalSecs = Total
    End Sub

End Class

Friend Class PageRepeatArgs
    Inherits System.EventArgs
    Private m_SecondsUntilRepeat As Integer = 0

    Sub New()

    End Sub

    Sub New(SecsValue As Integer)
        ' This goes through the property setter, so a negative argument is ignored and the
        ' countdown stays 0.
        MyClass.SecondsUntilRepeat = SecsValue
    End Sub

    Public Property SecondsUntilRepeat As Integer
        Get
            Return m_SecondsUntilRepeat
        End Get
        Set(value As Integer)
            ' A negative value is ignored and the previous value is kept.
            If value >= 0 Then m_SecondsUntilRepeat = value
        End Set
    End Property
    Public ReadOnly Property CountdownString As String
        Get
            Dim min As Integer, sec As Integer
            Dim iCount As Integer = m_SecondsUntilRepeat
            ' A value of zero or less leaves min and sec at 0, so the result is "0:00".
            If (iCount > 0) Then
                min = iCount \ 60
                sec = iCount Mod 60
            End If

            ' Seconds under 10 get a leading zero: 125 gives min 2 and sec 5, so "2:05"; 600 gives
            ' "10:00".
            If sec >= 10 Then
                Return String.Format("{0}:{1}", min, sec)
            Else
                Return String.Format("{0}:0{1}", min, sec)
            End If
        End Get
    End Property
End Class

Friend Class TextPageArea
    Public Property AreaType As CommEnums.TextPageTypes = CommEnums.TextPageTypes.Text
    Public Property AreaColor As CommEnums.TextPageColors = CommEnums.TextPageColors.Red
    Public Property AreaFont As CommEnums.TextPageFonts = CommEnums.TextPageFonts.Row8
    Public Property AreaMode As CommEnums.TextPageModes = CommEnums.TextPageModes.Fixed
    Public Property AreaText As String = ""
End Class

Friend Class TextPageSettings
    Public Property PageTime As Double = 0
    Public Property PageCount As Integer = 0
    Public Property StopFlag As CommEnums.TextPageStopFlags = CommEnums.TextPageStopFlags.StopDone
    Public Property Layout As CommEnums.TextPageLayouts = CommEnums.TextPageLayouts.None
    Public Property AreaValues As List(Of TextPageArea) = Nothing

    Public Sub New()
        Try
            ' Assigned through the backing field, so every new instance starts with an empty list
            ' instead of Nothing.
            _AreaValues = New List(Of TextPageArea)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>Returns the number of areas we need to specify for our layout.</summary>
    Public Function GetNumAreasForLayout() As Integer
        Dim iRet As Integer
        Try
            iRet = 0
            ' Any layout not listed here, including None, returns 0 areas.
            Select Case Layout
                Case CommEnums.TextPageLayouts.OneFull
                    iRet = 1
                Case CommEnums.TextPageLayouts.TwoHoriz, CommEnums.TextPageLayouts.TwoVertical
                    iRet = 2
                Case CommEnums.TextPageLayouts.ThreeSplitRight, CommEnums.TextPageLayouts.ThreeSplitLeft,
                    CommEnums.TextPageLayouts.ThreeSplitTop, CommEnums.TextPageLayouts.ThreeSplitBottom
                    iRet = 3
                Case CommEnums.TextPageLayouts.FourSplitFull
                    iRet = 4
            End Select

            Return iRet

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return 0
        End Try
    End Function

    ''' <summary>Returns True if the countdown is tied to the number of pages or is a timed value.</summary>
    Public Function IsTimed() As Boolean
        Dim bRet As Boolean
        Try
            bRet = False
            ' PageCount is checked first; a positive count or a positive time makes the page
            ' timed, and zero or negative values for both return False.
            If (Me.PageCount > 0) Then
                bRet = True
            ElseIf (Me.PageTime > 0) Then
                bRet = True
            End If
            Return bRet

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return bRet
        End Try
    End Function

End Class
End Namespace
