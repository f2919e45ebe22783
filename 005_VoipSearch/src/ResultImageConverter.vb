' Turns a bound image index into a BitmapImage from the ResultImages dictionary, for one-way
' display. Convert returns Nothing when the dictionary is unset, the index is missing, or the
' value can't be converted to Integer; ConvertBack always throws.
Imports System.Diagnostics
Imports System.Windows.Data
Imports System.Windows.Media.Imaging
Imports System.Globalization
Friend Class ResultImageConverter
    Implements IValueConverter

#Region " Private Members "
    ''' <summary>
    ''' Starts as Nothing until a caller assigns the dictionary, and Convert checks for that.
    ''' </summary>
    Private m_ResultImages As Dictionary(Of Integer, BitmapImage)
#End Region

#Region " Properties "
    Public Property ResultImages() As Dictionary(Of Integer, BitmapImage)
        Get
            Return Me.m_ResultImages
        End Get
        Set(ByVal val As Dictionary(Of Integer, BitmapImage))
            Me.m_ResultImages = val
        End Set
    End Property
#End Region

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim bmp As BitmapImage = Nothing
        Try
            Dim index As Integer = CInt(value)
            If Not (Me.m_ResultImages Is Nothing) AndAlso Me.m_ResultImages.ContainsKey(index) Then
                bmp = Me.m_ResultImages.Item(index)
            End If
        Catch ex As Exception
            ' The error is only traced, and the Nothing image is returned below.
            Trace.WriteLine(ex.ToString)
        End Try
        Return bmp
    End Function    ' Convert()

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException("This converter is for display only.")
    End Function    ' ConvertBack()
End Class
