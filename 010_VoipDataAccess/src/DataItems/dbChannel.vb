' Holds one device channel's settings as plain properties with empty or zero defaults, lets
' callers copy a channel through Clone, and checks whether its dial code is still the default one
' derived from the channel number. dbChannelCID carries only the caller ID name and number for a
' channel identified by MacNum and Channel.
Imports System.Text.RegularExpressions
Namespace DataItems
    Public Class dbChannel
        Implements ICloneable

        Public Property MacNum As String = ""
        Public Property Channel As Integer = 0
        Public Property DialCode As String = ""
        Public Property Description As String = ""
        Public Property AutoDestination As String = ""
        Public Property SecAutoDestination As String = ""
        Public Property CIDName As String = ""
        Public Property CIDNumber As String = ""
        Public Property CodecType As Integer = 0
        Public Property FwdBusy As String = ""
        Public Property FwdNoAnswer As String = ""
        Public Property NumRings As Integer = 0
        Public Property VOX As Boolean = False
        Public Property RecVol As Integer = 0
        Public Property XmtVol As Integer = 0
        Public Property PageVol As Integer = 0
        Public Property ExtRecVol As Integer = 0
        Public Property ExtXmtVol As Integer = 0
        Public Property PrivacyTone As Boolean = False
        Public Property PreAnnounce As Boolean = False
        Public Property DNDOverride As Integer = 0
        Public Property RingbackTone As Boolean = False
        Public Property IncompleteMsg As Boolean = False
        Public Property AuxInput As Boolean = False
        Public Property IdleTimeout As Integer = 0
        Public Property CallTimer As Integer = 0
        Public Property Supervised As Boolean = False
        Public Property OneWayFlag As Boolean = False
        Public Property LineOutFlag As Boolean = False
        Public Property AutoDTMF As String = ""
        Public Property AutoAnswer As Boolean = False
        Public Property DisableSpeaker As Boolean = False
        Public Property HalfDuplex As Boolean = False
        Public Property SupLogMsg As String = ""
        Public Property SupRptInterval As Integer = 0
        Public Property SupExtDialCode As String = ""
        Public Property SupTestTime As String = ""
#Region "DeviceEvents (DevType=14):"
        Public Property AnalogFailover As Boolean = False
#End Region
#Region "Ext Bank status:"
        Public Property NoFwdTimeout As Integer = 0
        Public Property RingToneValue As Integer = 0
        Public Property DTMFTone As Boolean = False
        Public Property ExtStatusEnabled As Boolean = False
        Public Property ExtStatusBankID As Integer = 0
#End Region
#Region "Stealth Page:"
        Public Property StealthEnable As Boolean = False
        Public Property StealthPassword As String = ""
#End Region
#Region "Tone Volumes:"
        Public Property RingToneVolume As Integer = 0
        Public Property RingbackVolume As Integer = 0
        Public Property PrivacyVolume As Integer = 0
        Public Property PreAnnVolume As Integer = 0
#End Region
#Region "Audio Status:"
        Public Property AudioStatusEnabled As Boolean = False
        Public Property AudioStatusAddress As String = ""
        Public Property AudioStatusPort As Integer = 0
        Public Property AudioStatusExtID As String = ""
#End Region
#Region "Staged Paging:"
        Public Property DisableCallQueue As Boolean = False
#End Region
#Region "DT-Lynk Blade:"
        Public Property SecondarySpeaker As Boolean = False
#End Region
        ''' <summary>
        ''' Explicit ICloneable implementation that hands back the typed Clone, so callers using the
        ''' interface get the same copy.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            Return (Me.Clone)
        End Function
        Public Function Clone() As dbChannel
            ' MemberwiseClone is a shallow copy. Every property here is a String, Integer or
            ' Boolean, so the copy holds only values and immutable strings, and editing it leaves
            ' the source channel unchanged.
            Return CType(Me.MemberwiseClone, dbChannel)
        End Function
        ''' <summary>
        ''' True only when DialCode, read as a whole number, equals 801 plus Channel. For example,
        ''' Channel 0 expects 801 and Channel 3 expects 804.
        ''' </summary>
        Public Function HasDefaultDialCode() As Boolean
            Try
                ' Negative channels and blank dial codes never count as default.
                If Channel < 0 OrElse String.IsNullOrWhiteSpace(DialCode) Then
                    Return False
                End If
                ' Anchored at both ends, so the whole string must be ASCII digits. Signs, spaces
                ' or extensions such as "804#" fail the test.
                Dim rgx As New Regex("\A[0-9]+\z")
                Dim rgxMatch As Match = rgx.Match(DialCode)
                If rgxMatch.Success Then
                    ' Leading zeros are lost in the conversion, so "0804" also matches channel 3.
                    ' A digit string too long for Integer throws, lands in the Catch and yields
                    ' False.
                    Dim digit As Integer = CInt(DialCode)
                    Dim defLen As Integer = CInt("801")
                    defLen = defLen + Channel
                    If digit = defLen Then
                        Return True
                    End If
                End If
            Catch ex As Exception
                ' Errors are only traced, and the method then falls through to False.
                Trace.WriteLine(ex.ToString)
            End Try
            Return False
        End Function
    End Class
    Public Class dbChannelCID
        Public Property MacNum As String = ""
        Public Property Channel As Integer = 0
        Public Property CIDName As String = ""
        Public Property CIDNumber As String = ""
    End Class
End Namespace
