' Holds one device record as plain mutable properties: identity text (MAC, IP, names), hardware
' counts, three version triples, status flags and update stamps. Each version triple becomes a
' System.Version through VoipDeviceInfo.VersFuncs.BuildVersion. WasEverUpdated derives a status
' from the two last-update fields. Clone gives callers a detached copy to edit.
Namespace DataItems
Public Class dbBox
    Implements ICloneable

    Public Property MacNum As String = ""
    Public Property IPAddr As String = ""
    Public Property BoxName As String = ""
    Public Property HostName As String = ""
    Public Property DomainName As String = ""
    Public Property Model As String = ""
    Public Property DevType As Integer = 0
    Public Property OrigType As Integer = 0
    Public Property Channels As Integer = 0
    Public Property Inputs As Integer = 0
    Public Property Relays As Integer = 0
    Public Property VirtRelays As Integer = 0
    Public Property AuxInputs As Integer = 0
    Public Property SerialPorts As Integer = 0
    Public Property Flashers As Integer = 0
    Public Property InputChannels As Integer = 0
    Public Property InputConfig As Integer = 0
    Public Property SoftwareMajor As Integer = 0
    Public Property SoftwareMinor As Integer = 0
    Public Property SoftwareBuild As Integer = 0
    Public Property ReplaceMajor As Integer = 0
    Public Property ReplaceMinor As Integer = 0
    Public Property ReplaceBuild As Integer = 0
    Public Property ToolVersMajor As Integer = 0
    Public Property ToolVersMinor As Integer = 0
    Public Property ScanState As Integer = 0
    Public Property WasVerified As Boolean = False
    Public Property WasReplaced As Boolean = False
    Public Property WasRecovered As Boolean = False
    Public Property UpdateRequired As Boolean = False
    Public Property ResetRequired As Boolean = False
    Public Property FirmSuggest As Boolean = False
    Public Property JustScanned As Boolean = False
    Public Property UseDefaults As Boolean = False
    Public Property LastUpdateName As String = ""
    Public Property LastUpdateTime As String = ""
    Public Property SecureStamp As String = ""
    Public Property DialCodeLength As Integer = 0
    Public Property StartupRev As String = ""
    Public Property ReplaceStartup As String = ""
    Public Property PlatformRev As String = ""
    Public Property PlatformTag As String = ""
    Public Property FirmwareTag As String = ""
    Public Property OneWayFlag As Boolean = False
    Public Property UseSecure As Boolean = False
    Public Property AskedUnsecure As Boolean = False
    Public Property TimeRev As String = ""
    Public Property HasDefaultGroup As Boolean = False
    Public Property EncryptGroup As String = ""
    Public Property CommState As Integer = 0

    ''' <summary>
    ''' True when LastUpdateTime has any non-blank text, or when LastUpdateName is non-blank and is
    ''' not "local". For example, name "LOCAL" with an empty time gives False, and name "admin"
    ''' gives True.
    ''' </summary>
    ReadOnly Property WasEverUpdated As Boolean
        Get
            If Not String.IsNullOrWhiteSpace(LastUpdateTime) Then
                Return True
            End If
            ' CompareMethod.Text ignores case, so "Local" and "LOCAL" are treated the same as
            ' "local".
            If Not String.IsNullOrWhiteSpace(LastUpdateName) AndAlso StrComp(LastUpdateName, "local", CompareMethod.Text) <> 0 Then
                Return True
            End If
            Return False
        End Get 'WasEverUpdated
    End Property

    ''' <summary>
    ''' Returns the box name when it has non-whitespace text and otherwise falls back to the MAC
    ''' number, so an unnamed device still shows something readable.
    ''' </summary>
    Public Overrides Function ToString() As String
        Try
            If String.IsNullOrWhiteSpace(_BoxName) Then
                Return _MacNum
            Else
                Return _BoxName
            End If
        Catch ex As Exception
            Return _MacNum
        End Try
    End Function

    ''' <summary>
    ''' This private explicit implementation forwards to the typed Clone, so code holding a dbBox
    ''' gets a dbBox back without a cast.
    ''' </summary>
    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    ''' <summary>
    ''' MemberwiseClone makes a shallow copy. Because every property is a String, Integer or
    ''' Boolean, the copy shares no mutable state with the source. On an exception the error is
    ''' traced and Nothing is returned, so callers must check for it.
    ''' </summary>
    Public Function Clone() As dbBox
        Try
            Return DirectCast(MemberwiseClone(), dbBox)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the current software version from the major, minor and build fields.
    ''' </summary>
    Public Function GetVersion() As System.Version
        Return VoipDeviceInfo.VersFuncs.BuildVersion(_SoftwareMajor, _SoftwareMinor, _SoftwareBuild)
    End Function 'GetVersion

    ''' <summary>
    ''' Builds the replacement version from its own triple, kept separate from the running software
    ''' version.
    ''' </summary>
    Public Function GetReplaceVersion() As System.Version
        Return VoipDeviceInfo.VersFuncs.BuildVersion(_ReplaceMajor, _ReplaceMinor, _ReplaceBuild)
    End Function 'GetReplaceVersion

    ''' <summary>
    ''' The tool version stores only major and minor, so 0 is always passed as the build.
    ''' </summary>
    Public Function GetToolVersion() As System.Version
        Return VoipDeviceInfo.VersFuncs.BuildVersion(_ToolVersMajor, _ToolVersMinor, 0)
    End Function 'GetToolVersion

End Class 'dbBox
End Namespace
