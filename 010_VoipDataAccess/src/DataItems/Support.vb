' Plain data records for secure-communication settings and serial hardware, each made of
' auto-properties that start as empty strings, zero or False. The channel and group map records
' inherit MapNum and a 64-bit SecureMap from dbSecureMap. dbSecureMap derives two UInteger values
' from SecureMap through DataSupport.DataConvert.GetHigh32 and GetLow32, for Friend callers. The
' channel and port records build display text from whichever of description, box name or MAC is
' filled in. The user record can copy itself.
Namespace DataItems


#Region "Secure Comm Items"

    Public Class dbSecureBox
        Public Property MacNum() As String = ""
        Public Property BoxName() As String = ""
        Public Property DevType() As Integer = 0
        Public Property SoftwareMajor() As Integer = 0
        Public Property SoftwareMinor() As Integer = 0
        Public Property SoftwareBuild() As Integer = 0
        Public Property SecureStamp() As String = ""
        Public Property ActiveStamp() As String = ""

        ''' <summary>
        ''' Passes the three stored version parts, in major, minor, build order, to
        ''' VoipDeviceInfo.VersFuncs.BuildVersion, so the result reflects the properties at the
        ''' moment of the call.
        ''' </summary>
        Public Function GetVersion() As Version
            Return VoipDeviceInfo.VersFuncs.BuildVersion(_SoftwareMajor, _SoftwareMinor, _SoftwareBuild)
        End Function
    End Class

    ''' <summary>
    ''' MapNum and SecureMap come from dbSecureMap. MacNum and Channel tie the map to one device
    ''' channel.
    ''' </summary>
    Public Class dbSecureChannelMap
        Inherits dbSecureMap

        Public Property MacNum() As String = ""
        Public Property Channel() As Integer = 0
    End Class

    Public Class dbSecureChannel
        Public Property MacNum() As String = ""
        Public Property Channel() As Integer = 0
        Public Property SuperDest() As Boolean = False
        Public Property AcceptInsecure() As Boolean = False
        Public Property DialCode() As String = ""
        Public Property Description() As String = ""
        Public Property BoxName() As String = ""

        Public Overrides Function ToString() As String
            Try
                Dim sRes As String = ""
                ' Len returns 0 for both Nothing and "", so either falls through to the next
                ' choice. The first non-empty of Description, BoxName and MacNum wins, and
                ' Description is used as it stands.
                If Len(_Description) > 0 Then
                    sRes = _Description
                ElseIf Len(_BoxName) > 0 Then
                    ' Channel is stored zero-based but shown one-based. For example, BoxName
                    ' "Lobby" with Channel 2 gives "Lobby - Channel 3".
                    sRes = _BoxName + " - Channel " + CStr(_Channel + 1)
                ElseIf Len(_MacNum) > 0 Then
                    sRes = _MacNum + " - Channel " + CStr(_Channel + 1)
                Else
                    sRes = ""
                End If
                Return sRes
            Catch ex As Exception
                Return ""
            End Try
        End Function

    End Class

    ''' <summary>
    ''' MapNum and SecureMap come from dbSecureMap. GroupID ties the map to a group instead of a
    ''' device channel.
    ''' </summary>
    Public Class dbSecureGroupMap
        Inherits dbSecureMap

        Public Property GroupID() As String = ""
    End Class

    Public Class dbSecureGroup
        Public Property GroupID() As String = ""
        Public Property SuperDest() As Boolean = False

    End Class

    Public Class dbSecureID
        Public Property SecureID() As Integer = 0
        Public Property SecureType() As Integer = 0
        Public Property SuperSource() As Boolean = False
    End Class

    Public Class dbSecureMap
        Public Property MapNum() As Integer = 0
        Public Property SecureMap() As ULong = 0UL

        ''' <summary>
        ''' Protected Friend limits the split values to this assembly and to derived classes. Public
        ''' callers see only the full ULong.
        ''' </summary>
        Protected Friend ReadOnly Property HighMap() As UInteger
            Get
                Return DataSupport.DataConvert.GetHigh32(SecureMap)
            End Get
        End Property

        Protected Friend ReadOnly Property LowMap() As UInteger
            Get
                Return DataSupport.DataConvert.GetLow32(SecureMap)
            End Get
        End Property
    End Class

    Public Class dbSecurePort
        Public Property MacNum() As String = ""
        Public Property Channel() As Integer = 0
        Public Property SecureID() As Integer = 0
        Public Property AllowOverride() As Boolean = False
        Public Property RequireID() As Boolean = False
        Public Property UserOverPort() As Boolean = False
        Public Property SuperSource() As Boolean = False
        Public Property Description() As String = ""
        Public Property BoxName() As String = ""

        Public Overrides Function ToString() As String
            Try
                Dim sRes As String = ""
                ' The precedence matches dbSecureChannel.ToString: Description first, then BoxName
                ' or MacNum with the one-based channel. For example, MacNum set, BoxName empty and
                ' Channel 0 gives "<mac> - Channel 1".
                If Len(_Description) > 0 Then
                    sRes = _Description
                ElseIf Len(_BoxName) > 0 Then
                    sRes = _BoxName + " - Channel " + CStr(_Channel + 1)
                ElseIf Len(_MacNum) > 0 Then
                    sRes = _MacNum + " - Channel " + CStr(_Channel + 1)
                Else
                    sRes = ""
                End If
                Return sRes
            Catch ex As Exception
                Return ""
            End Try
        End Function

    End Class

    Public Class dbSecureSystem
        Public Property IDNumber() As Integer = 0
        Public Property UseSecurity() As Boolean = False
        Public Property PinLength() As Integer = 0
        Public Property PasswdLength() As Integer = 0
        Public Property HideGlobal() As Boolean = False

        Public Property DefUserType() As Integer = 0
        Public Property DefSourceUser() As Boolean = False
        Public Property DefSourceChannel() As Boolean = False
        Public Property DefDestChannel() As Boolean = False
        Public Property DefDestGroup() As Boolean = False

        Public Property DefAllowOverride() As Boolean = False
        Public Property DefRequireID() As Boolean = False
        Public Property DefUserOverPort() As Boolean = False
        Public Property DefAcceptInsecure() As Boolean = False
    End Class

    Public Class dbSecureUser
        Implements ICloneable

        Public Property SecureID() As Integer = 0
        Public Property UserDesc() As String = ""
        Public Property UserType() As Integer = 0
        Public Property PinNum() As String = ""
        Public Property Passwd() As String = ""
        Public Property HotpToken() As String = ""
        Public Property HotpKey() As String = ""
        Public Property SuperSource() As Boolean = False

        ''' <summary>
        ''' The interface method is private and forwards to the public Clone, so ICloneable callers
        ''' get the same copy as a typed caller, only as Object.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Return Me.Clone
        End Function

        Public Function Clone() As dbSecureUser
            Try
                ' MemberwiseClone copies each field of this instance into a new object of the same
                ' type. The properties are Integer, Boolean and String, so the copy shares no
                ' mutable field with the original.
                Return DirectCast(MyBase.MemberwiseClone(), dbSecureUser)
            Catch ex As Exception
                ' A failure is written to Trace and Nothing is returned, so callers must check for
                ' Nothing instead of catching an exception.
                Trace.WriteLine(ex.ToString)
                Return Nothing
            End Try
        End Function
    End Class

#End Region ' Secure Comm Items

    ''' <summary>
    ''' CardType and DetectedType are kept as separate integers, so a configured card type and the
    ''' type found on the device can be stored side by side.
    ''' </summary>
    Public Class dbSerialCard
        Public Property MacNum() As String = ""
        Public Property CardNum() As Integer = 0
        Public Property CardType() As Integer = 0
        Public Property DetectedType() As Integer = 0
    End Class

    Public Class dbSerialProps
        ''' <summary>
        ''' MacNum and PortNum are kept together with the serial line settings and the two TCP port
        ''' numbers in one record.
        ''' </summary>
        Public Property MacNum() As String = ""
        Public Property PortNum() As Integer = 0
        Public Property BaudRate() As Integer = 0
        Public Property StopBits() As Integer = 0
        Public Property Parity() As Integer = 0
        Public Property DataBits() As Integer = 0
        Public Property FlowControl() As Integer = 0
        Public Property TcpCtrlPort() As Integer = 0
        Public Property TcpDataPort() As Integer = 0
        Public Property MaxConnections() As Integer = 0
        Public Property ConnectionTimeout() As Integer = 0
    End Class

End Namespace
