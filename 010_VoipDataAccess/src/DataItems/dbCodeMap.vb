' Holds one dial-code mapping row and turns it into display text. The row carries the owning MAC,
' box name, device type, dial code, index, sub index, two flags and a map format. The format
' drives all three display members: CodeString builds compact code text, ToString builds a
' descriptive label with an optional target suffix, and AllowEdit relies on HasExtFormat plus the
' missing flag. All members are plain field reads or writes, so no call order is required. Clone
' gives a shallow field-by-field copy.
Option Explicit On
Option Strict On
Option Infer Off
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums


Namespace DataItems


    Public Class dbCodeMap
        Implements ICloneable

        ''' <summary>
        ''' This is the default for _SubIndex. ToString adds channel text only when SubIndex is 0 or
        ''' more, so this value turns channel text off.
        ''' </summary>
        Public Const NO_SUB_INDEX As Integer = -1

        Private _MacNum As String = ""
        Private _BoxName As String = ""
        ''' <summary>
        ''' -1 until set. ToString casts this to DeviceTypes when picking the Device label.
        ''' </summary>
        Private _DevType As Integer = -1
        Private _DialCode As String = ""
        ''' <summary>
        ''' The index is zero-based. ToString shows Relay and Virtual Relay numbers as Index + 1,
        ''' and the hybrid formats map it to named items. CodeString prints it unchanged.
        ''' </summary>
        Private _Index As Integer = 0
        Private _Description As String = ""
        Private _SubIndex As Integer = NO_SUB_INDEX
        Private _IsMissing As Boolean = False
        ''' <summary>
        ''' When set, CodeString shows the bare dial code and ToString returns only Description,
        ''' skipping all format handling.
        ''' </summary>
        Private _IsEmtpyItem As Boolean = False
        ''' <summary>
        ''' Unknown falls to the Case Else branches of CodeString and ToString and is not an
        ''' extended format, so AllowEdit is false unless the row is marked missing.
        ''' </summary>
        Private _MapFormat As CodeMapFormats = CodeMapFormats.Unknown

        Sub New()

        End Sub

        Public Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal Value As String)
                _MacNum = Value
            End Set
        End Property

        Public Property BoxName() As String
            Get
                Return _BoxName
            End Get
            Set(ByVal Value As String)
                _BoxName = Value
            End Set
        End Property

        Public Property DevType() As Integer
            Get
                Return _DevType
            End Get
            Set(value As Integer)
                _DevType = value
            End Set
        End Property

        Public Property DialCode() As String
            Get
                Return _DialCode
            End Get
            Set(ByVal Value As String)
                _DialCode = Value
            End Set
        End Property

        Public Property Index() As Integer
            Get
                Return _Index
            End Get
            Set(ByVal Value As Integer)
                _Index = Value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal Value As String)
                _Description = Value
            End Set
        End Property

        Public Property SubIndex() As Integer
            Get
                Return _SubIndex
            End Get
            Set(value As Integer)
                _SubIndex = value
            End Set
        End Property

        Public Property IsMissing() As Boolean
            Get
                Return _IsMissing
            End Get
            Set(value As Boolean)
                _IsMissing = value
            End Set
        End Property

        Public Property IsEmtpyItem() As Boolean
            Get
                Return _IsEmtpyItem
            End Get
            Set(value As Boolean)
                _IsEmtpyItem = value
            End Set
        End Property

        Public Property MapFormat() As CodeMapFormats
            Get
                Return _MapFormat
            End Get
            Set(value As CodeMapFormats)
                _MapFormat = value
            End Set
        End Property


        Public Function Clone() As Object Implements ICloneable.Clone
            ' MemberwiseClone copies every field. Strings are immutable, so later changes to the
            ' clone's properties never alter the original.
            Return DirectCast(MemberwiseClone(), dbCodeMap)
        End Function


        ''' <summary>
        ''' True for a missing row or for any of the four formats that HasExtFormat accepts. For
        ''' example, Relay not missing gives False, VirtRelay gives True, and a missing Relay gives
        ''' True.
        ''' </summary>
        Public ReadOnly Property AllowEdit() As Boolean
            Get
                Dim chk As Boolean = False

                'set flag if missing, or has ext format
                If _IsMissing Then
                    chk = True
                Else
                    chk = HasExtFormat
                End If
                Return chk
            End Get
        End Property

        ''' <summary>
        ''' The blank dial code test comes first, so whitespace gives an empty string whatever the
        ''' flags or format are. For example, with DialCode "25" and Index 3, Relay gives "25-3",
        ''' while CtrlGroup or an empty-item row gives "25".
        ''' </summary>
        Public ReadOnly Property CodeString() As String
            Get
                Dim buf As String

                ' display dial code
                If String.IsNullOrWhiteSpace(_DialCode) Then
                    buf = String.Empty
                ElseIf _IsEmtpyItem Then
                    buf = _DialCode
                Else
                    Select Case _MapFormat
                        Case CodeMapFormats.CtrlGroup
                            buf = _DialCode
                        Case Else
                            buf = _DialCode & "-" & _Index
                    End Select
                End If

                Return buf
            End Get
        End Property


        ' does map code format include a subindex?
        Public ReadOnly Property HasExtFormat() As Boolean
            Get
                Dim chk As Boolean = False

                ' Only HybridStnCtrl, HybridStnFollow, HybridSysFollow and VirtRelay set the flag.
                ' Every other value leaves it False.
                Select Case _MapFormat
                    ' Relay, Device, CtrlGroup and Unknown are not extended formats.
                    Case CodeMapFormats.HybridStnCtrl
                        chk = True
                    Case CodeMapFormats.HybridStnFollow
                        chk = True
                    Case CodeMapFormats.HybridSysFollow
                        chk = True
                    Case CodeMapFormats.VirtRelay
                        chk = True
                End Select
                Return chk
            End Get
        End Property


        ''' <summary>
        ''' The label is built in two parts: a format-specific prefix from the Select, then an
        ''' optional " : ( target )" suffix. If an exception is thrown, whatever Result held at that
        ''' point is returned.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim UseBoxName As Boolean
            Dim UseDesc As Boolean
            Dim ChnlDesc As String = String.Empty
            Dim Result As String = String.Empty
            Dim TargetDesc As String = String.Empty

            Try
                'special handling for custom list items
                If _IsEmtpyItem Then
                    Result = _Description
                Else
                    ' UseDesc is always True on this path, so a non-blank Description always
                    ' outranks BoxName in the suffix.
                    UseDesc = True
                    If _SubIndex >= 0 Then
                        ' The channel is shown one-based, so SubIndex 0 gives " : Chnl 1". Only
                        ' the named HybridStnCtrl and HybridStnFollow labels append this text.
                        ChnlDesc = " : Chnl " & (_SubIndex + 1)
                    End If

                    ' set format choice based on code format
                    Select Case _MapFormat
                        Case CodeMapFormats.Relay
                            ' With DialCode "12" and Index 0 this gives "Code 12 - Relay 1". Relay
                            ' leaves UseBoxName False, so only Description can be appended.
                            Result = "Code " & _DialCode & " - Relay " & (_Index + 1)
                        Case CodeMapFormats.VirtRelay
                            UseBoxName = True
                            Result = "Code " & _DialCode & " - Virtual Relay " & (_Index + 1)
                        Case CodeMapFormats.Device
                            UseBoxName = True
                            ' The stored integer is cast to DeviceTypes and classified by
                            ' DeviceInfo.GetCodeMapDevType. Only the Server and Console results
                            ' get their own prefix.
                            Select Case DeviceInfo.GetCodeMapDevType(CType(_DevType, DeviceTypes))
                                Case CodeMapDevTypes.Server
                                    Result = "Server " & _DialCode
                                Case CodeMapDevTypes.Console
                                    Result = "Console " & _DialCode
                                Case Else
                                    Result = "Device " & _DialCode
                            End Select
                        Case CodeMapFormats.CtrlGroup
                            ' CtrlGroup leaves UseBoxName False, so its suffix can come only from
                            ' Description or the missing marker.
                            Result = "Group " & _DialCode
                        Case CodeMapFormats.HybridStnCtrl
                            UseBoxName = True
                            Result = "Code " & _DialCode
                            ' Only index 0 has a name. Any other index prints the raw number
                            ' without channel text; for example, Index 2 gives "Code 12 - 2".
                            Select Case _Index
                                Case 0
                                    Result = Result & " - Handsfree" & ChnlDesc
                                Case Else
                                    Result = Result & " - " & _Index
                            End Select
                        Case CodeMapFormats.HybridStnFollow
                            UseBoxName = True
                            Result = "Code " & _DialCode
                            ' Indexes 0 to 4 are named. For example, Index 1 with SubIndex 0 gives
                            ' "Code 12 - HF / Group : Chnl 1".
                            Select Case _Index
                                Case 0
                                    Result = Result & " - Sw Ctrl Item" & ChnlDesc
                                Case 1
                                    Result = Result & " - HF / Group" & ChnlDesc
                                Case 2
                                    Result = Result & " - Handsfree" & ChnlDesc
                                Case 3
                                    Result = Result & " - Group Page" & ChnlDesc
                                Case 4
                                    Result = Result & " - Call Btn" & ChnlDesc
                                Case Else
                                    Result = Result & " - " & _Index
                            End Select
                        Case CodeMapFormats.HybridSysFollow
                            UseBoxName = True
                            Result = "Code " & _DialCode
                            ' Unlike HybridStnCtrl and HybridStnFollow, these labels never include channel text.
                            Select Case _Index
                                Case 0
                                    Result = Result & " - CPU Relay 1"
                                Case 1
                                    Result = Result & " - CPU Relay 2"
                                Case 2
                                    Result = Result & " - CPU Relay 3"
                                Case 3
                                    Result = Result & " - CPU Relay 4"
                                Case 4
                                    Result = Result & " - Mic Input"
                                Case 5
                                    Result = Result & " - Stealth"
                                Case Else
                                    Result = Result & " - " & _Index
                            End Select
                        Case Else
                            ' This fallback matches CodeString's text with a "Code " prefix. For
                            ' example, DialCode "12" with Index 3 gives "Code 12-3", and the index
                            ' is not shifted.
                            Result = "Code " & _DialCode & "-" & _Index
                    End Select

                    ' look up target device if info flag is set
                    ' expects to see a target device name for all primary items (those without a sub index)
                    If _IsMissing Then
                        ' A missing row always shows "?" and never shows Description or BoxName.
                        ' For example, "Group 5 : ( ? )".
                        TargetDesc = "?"
                    Else
                        'check for desc first
                        If UseDesc AndAlso String.IsNullOrWhiteSpace(TargetDesc) AndAlso Not String.IsNullOrWhiteSpace(_Description) Then
                            ' Description comes first. BoxName is only tried below when
                            ' Description is blank and the format set UseBoxName.
                            TargetDesc = _Description
                        End If

                        ' use box name only if allowed
                        If UseBoxName AndAlso String.IsNullOrWhiteSpace(TargetDesc) AndAlso Not String.IsNullOrWhiteSpace(_BoxName) Then
                            TargetDesc = _BoxName
                        End If
                    End If
                    ' For example, a Device row with DialCode "7", a blank Description and BoxName
                    ' "Lobby" gives "Device 7 : ( Lobby )". A row with neither value gets no
                    ' suffix.
                    If Not String.IsNullOrWhiteSpace(TargetDesc) Then
                        Result = Result & " : ( " & TargetDesc & " )"
                    End If

                End If

            Catch ex As Exception

            End Try

            Return Result
        End Function

    End Class
End Namespace
