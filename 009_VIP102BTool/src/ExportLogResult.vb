''' <summary>
''' Holds the outcome of a log export: whether it ran, whether errors occurred, and the log file
''' path. HasErrorsToShow combines all three so callers know when there is a log worth presenting.
''' </summary>
Class ExportLogResult

    Public Sub New()
        LogFile = String.Empty
    End Sub

    Private _AnyErrors As Boolean
    Public Property AnyErrors() As Boolean
        Get
            Return _AnyErrors
        End Get
        Set(ByVal value As Boolean)
            _AnyErrors = value
        End Set
    End Property

    Private _WasExported As Boolean
    Public Property WasExported() As Boolean
        Get
            Return _WasExported
        End Get
        Set(ByVal value As Boolean)
            _WasExported = value
        End Set
    End Property

    Private _LogFile As String
    Public Property LogFile() As String
        Get
            Return _LogFile
        End Get
        Set(ByVal value As String)
            _LogFile = value
        End Set
    End Property

    Public ReadOnly Property HasErrorsToShow() As Boolean
        Get
            ' True only when the export ran, errors were flagged and the path has non-whitespace
            ' text; otherwise the getter falls through and returns the Boolean default, False.
            If WasExported And AnyErrors AndAlso Not String.IsNullOrWhiteSpace(LogFile) Then Return True
        End Get
    End Property

End Class
