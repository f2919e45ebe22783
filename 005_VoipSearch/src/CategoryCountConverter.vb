' Turns a bound category ID into a count from the Counts dictionary, for one-way display. Convert
' returns 0 when Counts is unset, the key is missing, the value can't be converted to Integer, or
' the stored count is negative; ConvertBack always throws.
Imports System.Diagnostics
Imports System.Windows.Data
Imports System.Globalization
Friend Class CategoryCountConverter
    Implements IValueConverter

#Region " Private Members "
    Private m_Counts As Dictionary(Of Integer, Integer) = Nothing
#End Region

#Region " Properties "
    Public Property Counts() As Dictionary(Of Integer, Integer)
        Get
            Return Me.m_Counts
        End Get
        Set(ByVal val As Dictionary(Of Integer, Integer))
            Me.m_Counts = val
        End Set
    End Property
#End Region

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim Result As Integer = 0
        Try
            ' A value that isn't numeric makes CInt throw, and the Catch below returns 0.
            Dim category As Integer = CInt(value)   ' category ID
            If Not (Me.m_Counts Is Nothing) AndAlso Me.m_Counts.ContainsKey(category) Then
                ' Negative counts are clamped, so a stored -3 shows as 0.
                Result = Math.Max(Me.m_Counts.Item(category), 0)
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException("This converter is for display only.")
    End Function
End Class
