' Turns a bound category ID into a description from the Descriptions dictionary, for one-way
' display. Whenever no usable text is found, Convert falls back to MiscDesc, which starts as
' MISC_DESC. ConvertBack always throws.
Imports System.Diagnostics
Imports System.Windows.Data
Imports System.Globalization
Friend Class CategoryDescConverter
    Implements IValueConverter

    Public Const MISC_DESC As String = "Miscellaneous"

#Region " Private Members "
    Private m_MiscDesc As String = CategoryDescConverter.MISC_DESC
    Private m_Descriptions As Dictionary(Of Integer, String) = Nothing
#End Region

#Region " Properties "
    Public Property Descriptions() As Dictionary(Of Integer, String)
        Get
            Return Me.m_Descriptions
        End Get
        Set(ByVal val As Dictionary(Of Integer, String))
            Me.m_Descriptions = val
        End Set
    End Property

    ''' <summary>
    ''' The setter ignores Nothing and empty strings, so the fallback text is never empty.
    ''' </summary>
    Public Property MiscDesc() As String
        Get
            Return Me.m_MiscDesc
        End Get
        Set(ByVal val As String)
            If Not (val Is Nothing) AndAlso val.Length > 0 Then
                Me.m_MiscDesc = val
            End If
        End Set
    End Property
#End Region

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' The fallback is set first so that every exit, including the Catch, returns the
        ' miscellaneous text.
        Dim result As String = Me.m_MiscDesc
        Try
            Dim category As Integer = CInt(value)
            If Not (Me.m_Descriptions Is Nothing) AndAlso Me.m_Descriptions.ContainsKey(category) Then
                Dim desc As String = Me.m_Descriptions.Item(category)
                ' An empty or Nothing entry in the dictionary also falls back to MiscDesc, so a
                ' blank label is never shown.
                If Not (desc Is Nothing) AndAlso desc.Length > 0 Then
                    result = desc
                End If
            End If
            Return result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return result
        End Try
    End Function    ' Convert()

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotSupportedException("This converter is for display only.")
    End Function    ' ConvertBack()

End Class
