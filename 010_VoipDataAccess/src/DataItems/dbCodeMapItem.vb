' Describes one dial code mapping that points at either a relay of a device or a server, and turns
' it into display text. ToString picks its label by RecType, while CodeString gives a short
' code-and-index key. Index is stored zero-based: ToString shows it plus one, while CodeString
' shows it as stored.
Imports VoipDeviceInfo.DeviceEnums

Namespace DataItems
    ''' <summary>
    ''' What a code map item points at: a relay of a device, or a server.
    ''' </summary>
    Public Enum CodeMapItemTypes
        Relay
        Server
    End Enum

    Public Class dbCodeMapItem

        ''' <summary>
        ''' Defaults to 0, which is Relay, the first enum member.
        ''' </summary>
        Public Property RecType As CodeMapItemTypes = 0
        Public Property MacNum As String = ""
        Public Property BoxName As String = ""
        Public Property DialCode As String = ""
        Public Property Index As Integer = 0
        Public Property Description As String = ""        '--used for server descriptions


        Public Overrides Function ToString() As String
            Dim retstring As String = ""
            Try
                Select Case _RecType
                    Case CodeMapItemTypes.Relay
                        ' VB evaluates + before &, so DialCode "12" with Index 0 gives "Code 12 -
                        ' Relay 1".
                        retstring = "Code " & _DialCode & " - Relay " & _Index + 1
                        If _Description.Length > 0 Then
                            retstring &= " : ( " & _Description & " )"
                        End If
                    Case CodeMapItemTypes.Server
                        retstring = "Server " & _DialCode
                        If _Description.Length > 0 Then
                            retstring &= " : ( " & _Description & " )"
                        ElseIf _BoxName.Length > 0 Then
                            retstring &= " : ( " & _BoxName & " )"
                        End If
                    Case Else
                        retstring = "Code " & _DialCode & " - Item " & _Index + 1
                        If _Description.Length > 0 Then
                            retstring &= " : ( " & _Description & " )"
                        End If
                End Select

                Return retstring
            Catch ex As Exception
                Return retstring
            End Try

        End Function

        Public ReadOnly Property CodeString() As String
            Get
                If _DialCode.Length = 0 Then Return ""
                ' DialCode "12" with Index 0 gives "12-0", and an empty DialCode gives an empty
                ' string.
                Return _DialCode & "-" & _Index
            End Get
        End Property

    End Class
End Namespace
