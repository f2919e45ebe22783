Imports VIP102BTool.VoipComm.CommEnums

Namespace VoipComm

    ''' <summary>
    ''' Define structures & events used by various VoipCommXXX classes
    ''' </summary>

#Region "Structures used with Voip Communications PlugIn"
    ''' <summary>
    ''' Holds info describing VoIP AutoPage settings
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class VoipPageSettings
        ''' <summary>
        ''' The field starts at DEF_REPEAT_INTERVAL (5) without passing through the RepeatInterval
        ''' setter, so the default must stay within MIN_REPEAT_INTERVAL..MAX_REPEAT_INTERVAL.
        ''' </summary>
        Private m_RepeatInterval As Integer = DEF_REPEAT_INTERVAL
        Public Const MIN_REPEAT_INTERVAL As Integer = 1
        Public Const MAX_REPEAT_INTERVAL As Integer = 300
        Public Const DEF_REPEAT_INTERVAL As Integer = 5

        Public Property GroupID As String = ""
        Public Property Priority As Integer = 10
        Public Property AckFlag As PageAckFlags = PageAckFlags.None
        Public Property PageMode As VoipPageModes = VoipPageModes.PageSingle
        Public Property VolumeFlag As PageVolFlags = PageVolFlags.Ignore
        Public Property VolumeValue As Integer = 0
        Public Property EncryptKey As String = ""
        Public Property NumGroups As Integer = 1
        Public Property AudioFileName As String = ""
        Public Property AudioProcess As Boolean = False
        Public Property UseChannelCode As Boolean = False

        ''' <summary>
        ''' Starts as Nothing but is replaced with an empty list in the constructor.
        ''' </summary>
        Public Property AudioItemList As List(Of VoipAudioItem) = Nothing
        ''' <summary>
        ''' Starts as Nothing but is replaced with a new TextPageSettings in the constructor.
        ''' </summary>
        Public Property TextSettings As TextPageSettings = Nothing             ' Text Page Settings

        Public Sub New()
            Try
                ' The backing fields are set directly, replacing the Nothing initializers. If
                ' either constructor throws, the error is only traced, and that property stays
                ' Nothing.
                _TextSettings = New TextPageSettings()
                _AudioItemList = New List(Of VoipAudioItem)
            Catch ex As Exception
                System.Diagnostics.Trace.WriteLine(ex.ToString())
            End Try
        End Sub

        ''' <summary>
        ''' Set allowed interval time to "MIN_REPEAT_INTERVAL" if trying to set less than 1,
        ''' "MAX_REPEAT_INTERVAL" for values more than that max value.
        ''' </summary>
        ''' <value></value>
        Public Property RepeatInterval() As Integer
            Get
                Return m_RepeatInterval
            End Get
            Set(ByVal NewValue As Integer)
                ' Out-of-range values are clamped instead of rejected. Example: 0 becomes 1, 500
                ' becomes 300, and 45 is stored as given.
                If (NewValue < MIN_REPEAT_INTERVAL) Then
                    m_RepeatInterval = MIN_REPEAT_INTERVAL
                ElseIf (NewValue > MAX_REPEAT_INTERVAL) Then
                    m_RepeatInterval = MAX_REPEAT_INTERVAL
                Else
                    m_RepeatInterval = NewValue
                End If
            End Set
        End Property

        ''' <summary>
        ''' return an AudioPageInfo object filled with relevant settings
        ''' </summary>
        ''' <returns>AudioPageInfo object</returns>
        ''' <remarks></remarks>
        Public Function GetAudioPageInfo() As AudioPageInfo
            ' Only these five settings go into the AudioPageInfo. GroupID, PageMode,
            ' RepeatInterval, EncryptKey, the audio items and the text settings are not carried
            ' over. A new object is built on each call.
            Return New AudioPageInfo With {.Priority = Priority, _
                                           .AckFlag = AckFlag, _
                                           .VolumeFlag = VolumeFlag, _
                                           .VolumeValue = VolumeValue, _
                                           .UseChannelCode = UseChannelCode}
        End Function
    End Class

    ''' <summary>
    ''' Holds detailed volume response info
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class VolResponse
        Inherits VolumeValues

        ''' <summary>
        ''' The five volume levels come from VolumeValues. HasPageVol and HasExtVols are stored
        ''' separately from those levels.
        ''' </summary>
        Public Property MacNum As String = ""
        Public Property MessageID As Integer
        Public Property Channel As Integer
        Public Property HasPageVol As Boolean
        Public Property HasExtVols As Boolean
    End Class

    ''' <summary>
    ''' Define the arguments that are sent with our ScanUpdate events
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class ScanEventArgs
        Inherits EventArgs

        Public Property ScanStatus As String = ""

        ''' <summary>
        ''' define a constructor that takes what will be various args
        ''' </summary>
        ''' <param name="StatusInfo">Status update</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal StatusInfo As String)
            Try
                ' The given value is stored as is. Nothing is accepted, so handlers must allow for
                ' it.
                _ScanStatus = StatusInfo
            Catch ex As Exception
                System.Diagnostics.Trace.WriteLine( _
                    ex.ToString())
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Define the arguments that are sent with our Beacon events
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class BeaconEventArgs
        Inherits EventArgs

        Public Property BeaconItem As DiscoveryInfo = Nothing

        ''' <summary>
        ''' define a constructor that takes what will be various args
        ''' </summary>
        ''' <param name="MyItem">The info object that the event needs to return</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal MyItem As DiscoveryInfo)
            Try
                ' Nothing is accepted here, so BeaconItem can reach handlers as Nothing.
                _BeaconItem = MyItem
            Catch ex As Exception
                System.Diagnostics.Trace.WriteLine(ex.ToString())
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Define the arguments that are sent with our Page events
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class PageEventArgs
        Inherits EventArgs

        Public Property PageItem As VoipPageItem = Nothing

        ''' <summary>
        ''' define a constructor that takes a VoipPageItem
        ''' </summary>
        ''' <param name="MyItem">The info object that the event needs to return</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal MyItem As VoipPageItem)
            Try
                ' Nothing is accepted here, so PageItem can reach handlers as Nothing.
                _PageItem = MyItem
            Catch ex As Exception
                System.Diagnostics.Trace.WriteLine(ex.ToString())
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Define the arguments that are sent with our Volume Response events
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class VolRespEventArgs
        Inherits EventArgs

        Public Property VolResp As VolResponse = Nothing

        ''' <summary>
        ''' define a constructor that takes Volume Response info
        ''' </summary>
        ''' <param name="MyItem">The info object that the event needs to return</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal MyItem As VolResponse)
            Try
                ' Nothing is accepted here, so VolResp can reach handlers as Nothing.
                _VolResp = MyItem
            Catch ex As Exception
                System.Diagnostics.Trace.WriteLine(ex.ToString())
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' IP Addresses
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class IPDataItem
        Inherits EventArgs

        ''' <summary>
        ''' Each string starts empty rather than Nothing, so an unset address reads as "".
        ''' </summary>
        Public Property MacNum As String = ""
        Public Property DevType As Integer = 0
        Public Property DHCP As Boolean = False
        Public Property IPAddr As String = ""
        Public Property NetMask As String = ""
        Public Property Gateway As String = ""
        Public Property DNS1 As String = ""
        Public Property DNS2 As String = ""
        Public Property CurrentIP As String = ""
    End Class

    ''' <summary>
    ''' Holds values that describe how to set remote volume levels
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class VolumeParams
        Inherits VolumeValues

        ''' <summary>
        ''' Each flag is paired with the inherited volume of the same name (InputFlag with InputVol,
        ''' and so on). Every flag starts as Ignore.
        ''' </summary>
        Public Property InputFlag As VolUseFlags = VolUseFlags.Ignore
        Public Property OutputFlag As VolUseFlags = VolUseFlags.Ignore
        Public Property PageFlag As VolUseFlags = VolUseFlags.Ignore
        Public Property ExtRecFlag As VolUseFlags = VolUseFlags.Ignore
        Public Property ExtXmtFlag As VolUseFlags = VolUseFlags.Ignore

        ''' <summary>
        ''' detect whether at least one volume flag is set to the specified value
        ''' </summary>
        ''' <param name="FlagValue">The flag value to test for</param>
        ''' <returns>True if the specified FlagValue has been set, False otherwise</returns>
        ''' <remarks></remarks>
        Public Function AnyFlagsSet(ByVal FlagValue As VolUseFlags) As Boolean
            Dim bRet As Boolean

            ' The checks stop at the first flag that matches. If none match, bRet keeps its
            ' default of False.
            If (InputFlag = FlagValue) Then
                bRet = True
            ElseIf (OutputFlag = FlagValue) Then
                bRet = True
            ElseIf (PageFlag = FlagValue) Then
                bRet = True
            ElseIf (ExtRecFlag = FlagValue) Then
                bRet = True
            ElseIf (ExtXmtFlag = FlagValue) Then
                bRet = True
            End If

            Return bRet
        End Function

        ''' <summary>
        ''' create a duplicate set of VolumeParams
        ''' </summary>
        ''' <returns>A VolumeParams object</returns>
        ''' <remarks></remarks>
        Public Function CloneParams() As VolumeParams
            ' All five flag and volume pairs are copied into a new object, so later changes to the
            ' copy do not affect this one.
            Return New VolumeParams With {.InputFlag = InputFlag, _
                                          .InputVol = InputVol, _
                                          .OutputFlag = OutputFlag, _
                                          .OutputVol = OutputVol, _
                                          .PageFlag = PageFlag, _
                                          .PageVol = PageVol, _
                                          .ExtRecFlag = ExtRecFlag, _
                                          .ExtRecVol = ExtRecVol, _
                                          .ExtXmtFlag = ExtXmtFlag, _
                                          .ExtXmtVol = ExtXmtVol}
        End Function

        ''' <summary>
        ''' set all volume info to defaults
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub InitVolumeParams()
            ' The inherited volumes are set to 0 first, then every flag goes back to Ignore, so
            ' the object matches a newly constructed VolumeParams.
            InitVolumeValues()

            InputFlag = VolUseFlags.Ignore
            OutputFlag = VolUseFlags.Ignore
            PageFlag = VolUseFlags.Ignore
            ExtRecFlag = VolUseFlags.Ignore
            ExtXmtFlag = VolUseFlags.Ignore
        End Sub

        ''' <summary>
        ''' compare two sets of VolumeParams against each other
        ''' </summary>
        ''' <param name="obj">The 2nd set of params to compare</param>
        ''' <returns>True if obj and current object are identical</returns>
        ''' <remarks></remarks>
        Public Function ParamsAreEqual(ByVal obj As VolumeParams) As Boolean
            Dim bRet As Boolean

            ' A Nothing obj leaves bRet at its default of False, so it never counts as equal.
            If (Not (obj Is Nothing)) Then
                ' Every flag and volume pair must match. Any new setting added to VolumeParams
                ' must also be added here, in CloneParams, InitVolumeParams and
                ' StoreFlaggedParams, or it will be ignored.
                If (Not (Me.InputFlag = obj.InputFlag)) Then
                    bRet = False
                ElseIf (Not (Me.InputVol = obj.InputVol)) Then
                    bRet = False
                ElseIf (Not (Me.OutputFlag = obj.OutputFlag)) Then
                    bRet = False
                ElseIf (Not (Me.OutputVol = obj.OutputVol)) Then
                    bRet = False
                ElseIf (Not (Me.PageFlag = obj.PageFlag)) Then
                    bRet = False
                ElseIf (Not (Me.PageVol = obj.PageVol)) Then
                    bRet = False
                ElseIf (Not (Me.ExtRecFlag = obj.ExtRecFlag)) Then
                    bRet = False
                ElseIf (Not (Me.ExtRecVol = obj.ExtRecVol)) Then
                    bRet = False
                ElseIf (Not (Me.ExtXmtFlag = obj.ExtXmtFlag)) Then
                    bRet = False
                ElseIf (Not (Me.ExtXmtVol = obj.ExtXmtVol)) Then
                    bRet = False
                Else
                    bRet = True
                End If
            End If

            Return bRet
        End Function

        ''' <summary>
        ''' using the specified FlagValue, store all volume settings in current object
        ''' that were set to FlagValue in the passed in VolumeParams object.
        ''' </summary>
        ''' <param name="obj">An object containing the volume settings</param>
        ''' <param name="FlagValue">The specified flag value</param>
        ''' <remarks></remarks>
        Public Sub StoreFlaggedParams(ByVal obj As VolumeParams, _
                                      ByVal FlagValue As VolUseFlags)
            ' Only the settings whose flag equals FlagValue are taken from obj, each with its
            ' volume, and every other setting here keeps its current flag and volume. Example: if
            ' only obj.PageFlag equals FlagValue, only PageFlag and PageVol change. A Nothing obj
            ' leaves this object unchanged.
            If (Not (obj Is Nothing)) Then
                If (obj.InputFlag = FlagValue) Then
                    InputFlag = obj.InputFlag
                    InputVol = obj.InputVol
                End If

                If (obj.OutputFlag = FlagValue) Then
                    OutputFlag = obj.OutputFlag
                    OutputVol = obj.OutputVol
                End If

                If (obj.PageFlag = FlagValue) Then
                    PageFlag = obj.PageFlag
                    PageVol = obj.PageVol
                End If

                If (obj.ExtRecFlag = FlagValue) Then
                    ExtRecFlag = obj.ExtRecFlag
                    ExtRecVol = obj.ExtRecVol
                End If

                If (obj.ExtXmtFlag = FlagValue) Then
                    ExtXmtFlag = obj.ExtXmtFlag
                    ExtXmtVol = obj.ExtXmtVol
                End If
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Holds values describing the various volume levels
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class VolumeValues
        Public Property InputVol As Integer
        Public Property OutputVol As Integer
        Public Property PageVol As Integer
        Public Property ExtRecVol As Integer
        Public Property ExtXmtVol As Integer

        ''' <summary>
        ''' sets all volume values to 0
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub InitVolumeValues()
            ' Each level is reset to 0, the same value a newly created object holds.
            InputVol = 0
            OutputVol = 0
            PageVol = 0
            ExtRecVol = 0
            ExtXmtVol = 0
        End Sub
    End Class
#End Region

End Namespace
