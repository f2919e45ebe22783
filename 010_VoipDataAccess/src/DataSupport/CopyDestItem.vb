' Carries the selection details of one copy destination: its key, MAC number, indexes and hardware
' values, plus a time revision string and Version object for version comparisons.
Option Explicit On
Option Strict On
Option Compare Binary

Imports VoipDataAccess.DataCommon

Namespace DataSupport
    Public Class CopyDestItem
        Public Sub New()
        End Sub

        ' destination selection info
        Public Property ItemKey As String = ""
        Public Property MacNum As String = ""
        Public Property BaseIndex As Integer = 0
        Public Property ItemNum As Integer = 0
        Public Property DevType As Integer = 0
        Public Property NumChannels As Integer = 0
        Public Property InputConfig As Integer = 0
        Public Property CardType As Integer = 0

        ' used for version comparisons
        Public Property TimeRev As String = ""
        ''' <summary>
        ''' Nothing until a caller assigns it, unlike the string fields, which start empty.
        ''' </summary>
        Public Property VersObj As Version = Nothing

    End Class
End Namespace
