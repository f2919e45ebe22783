' Maps a bound object to Visibility for one-way display: Nothing collapses the element and any
' other value shows it.
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows
Friend Class ObjectVisibleConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Collapsed rather than Hidden, so the element also gives up its layout space.
        If value Is Nothing Then
            Return Visibility.Collapsed
        Else
            Return Visibility.Visible
        End If
    End Function    ' Convert()

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException("This converter is for display only.")
    End Function    ' ConvertBack()
End Class
