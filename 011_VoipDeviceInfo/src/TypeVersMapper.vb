''' <summary>
''' Builds, at construction, a two-level table that maps each old device type to the new types it
''' may be replaced by, with a ReplaceRules entry that says which settings to adjust during that
''' replacement. New calls InitializeInfo, which walks every DeviceTypes value and asks
''' GetAllDeviceRules for that type's rule set. GetAllDeviceRules hands the two speaker types to
''' dedicated builders and builds the other rule sets inline. GetReplaceRules, GetReplaceTypes and
''' ReplaceAllowed only read the table afterwards. ReplaceRules is a property bag whose Adjust
''' methods set a value together with the flag that says it should be applied.
''' </summary>
Public Class ReplaceInfo
    ''' <summary>
    ''' The outer key is the old type and the inner key is the new type. It is filled only by
    ''' InitializeInfo, and a type with no rules gets no outer entry at all.
    ''' </summary>
    Private m_Info As Dictionary(Of DeviceEnums.DeviceTypes, Dictionary(Of DeviceEnums.DeviceTypes, ReplaceRules))

    Public Sub New()
        'Set up the database of replacements
        Me.InitializeInfo()
    End Sub

    ''' <summary>
    ''' Organizes the substitution logic into a queryable structure,
    ''' the dictionary of rules hashed uniquely by old type and new type
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function InitializeInfo() As Boolean
        Try

            Dim DevTypes As System.Array
            Dim TypeItem As DeviceEnums.DeviceTypes
            Dim DevRuleList As Dictionary(Of DeviceEnums.DeviceTypes, ReplaceRules)

            ' Starts as success and turns False on an empty enum or an exception, but New discards
            ' this result, so a failed build leaves only the entries added before the failure.
            InitializeInfo = True
            m_Info = New Dictionary(Of DeviceEnums.DeviceTypes, Dictionary(Of DeviceEnums.DeviceTypes, ReplaceRules))

            'Put all the specific listings into the collection
            DevTypes = System.Enum.GetValues(GetType(DeviceEnums.DeviceTypes))
            If DevTypes.Length = 0 Then
                InitializeInfo = False
                Exit Function
            Else
                For Each TypeItem In DevTypes
                    DevRuleList = GetAllDeviceRules(TypeItem)
                    ' Types that fall to Case Else come back as Nothing and are skipped, so
                    ' lookups for them find no outer key.
                    If DevRuleList IsNot Nothing AndAlso DevRuleList.Count > 0 Then
                        m_Info.Add(TypeItem, DevRuleList)
                    End If
                Next
            End If

        Catch ex As Exception
            InitializeInfo = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Returns Nothing when the pair has no rule, including when both types are the same, because
    ''' the table holds no self-entries. For example, DevAppServer to DevSiteManager yields a rule
    ''' with those two types and every Set flag False.
    ''' </summary>
    Public Function GetReplaceRules(ByVal OldDevType As DeviceEnums.DeviceTypes, ByVal NewDevType As DeviceEnums.DeviceTypes) As ReplaceRules
        Dim colDevRules As Dictionary(Of DeviceEnums.DeviceTypes, ReplaceRules)

        GetReplaceRules = Nothing
        colDevRules = Nothing

        Try
            If m_Info.TryGetValue(OldDevType, colDevRules) Then
                If colDevRules.ContainsKey(NewDevType) Then
                    'See if there are rules for the two device types respectively
                    GetReplaceRules = colDevRules(NewDevType).Clone
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Returns all device types that are replacement candidates for the given device
    ''' </summary>
    ''' <param name="OldDevType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetReplaceTypes(ByVal OldDevType As DeviceEnums.DeviceTypes) As HashSet(Of DeviceEnums.DeviceTypes)
        ' Always returns a set, which is empty when the type has no rules. For example,
        ' DevAppServer gives {DevAppServerPro, DevSiteManager}, while DevAppServerPro gives only
        ' {DevSiteManager}. The lookup is not transitive.
        Dim hsRet As New HashSet(Of DeviceEnums.DeviceTypes)
        Dim dictReplaceTo As Dictionary(Of DeviceEnums.DeviceTypes, ReplaceRules)
        Dim devtype As DeviceEnums.DeviceTypes

        dictReplaceTo = Nothing
        Try
            If m_Info.TryGetValue(OldDevType, dictReplaceTo) AndAlso dictReplaceTo IsNot Nothing AndAlso dictReplaceTo.Count > 0 Then
                For Each devtype In dictReplaceTo.Keys
                    hsRet.Add(devtype)
                Next
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return hsRet

    End Function

    Public Function ReplaceAllowed(ByVal OldDevType As DeviceEnums.DeviceTypes, ByVal NewDevType As DeviceEnums.DeviceTypes) As Boolean
        Dim colDevRules As Dictionary(Of DeviceEnums.DeviceTypes, ReplaceRules)

        ' Nothing assigned to a Boolean is False, so every path that does not set True denies the
        ' replacement.
        ReplaceAllowed = Nothing
        colDevRules = Nothing

        Try
            ' Negative types, such as the -1 that ReplaceRules uses for an unset type, are always
            ' refused.
            If OldDevType >= 0 And NewDevType >= 0 Then
                ' Keeping the same type is always allowed, even though the table has no entry for
                ' it and GetReplaceRules would return Nothing for this pair.
                If OldDevType = NewDevType Then
                    ReplaceAllowed = True
                ElseIf m_Info.TryGetValue(OldDevType, colDevRules) Then
                    If colDevRules.ContainsKey(NewDevType) Then
                        'See if there are rules for the two device types respectively
                        ReplaceAllowed = True
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            'NOOP, We simply won't allow the replacement
        End Try

    End Function

    ''' <summary>
    ''' Adds any new device rules into the dictionary
    ''' </summary>
    ''' <param name="DevType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAllDeviceRules(ByVal DevType As DeviceEnums.DeviceTypes) As Dictionary(Of DeviceEnums.DeviceTypes, ReplaceRules)
        Dim colReplaceRules As Dictionary(Of DeviceEnums.DeviceTypes, ReplaceRules)
        Dim objDevRules As ReplaceRules

        GetAllDeviceRules = Nothing
        colReplaceRules = Nothing

        Try
            ' Each inner dictionary is keyed by NewDevType through Dictionary.Add, so listing the
            ' same target twice for one type throws. The exception is caught, and the type then
            ' gets no rules.
            Select Case DevType
                Case DeviceEnums.DeviceTypes.DevOWSpkr
                    GetAllDeviceRules = GetGen2OWSpkrRules(DevType)
                Case DeviceEnums.DeviceTypes.DevTBSpkr
                    GetAllDeviceRules = GetGen2TBSpkrRules(DevType)
                ' The two VCS types map to each other, so ReplaceAllowed is True in both
                ' directions.
                Case DeviceEnums.DeviceTypes.DevVCSHybrid
                    colReplaceRules = New Dictionary(Of DeviceEnums.DeviceTypes, ReplaceRules)
                    objDevRules = New ReplaceRules(DevType, DeviceEnums.DeviceTypes.DevVCSExpand)
                    colReplaceRules.Add(objDevRules.NewDevType, objDevRules)
                    GetAllDeviceRules = colReplaceRules
                Case DeviceEnums.DeviceTypes.DevVCSExpand
                    colReplaceRules = New Dictionary(Of DeviceEnums.DeviceTypes, ReplaceRules)
                    objDevRules = New ReplaceRules(DevType, DeviceEnums.DeviceTypes.DevVCSHybrid)
                    colReplaceRules.Add(objDevRules.NewDevType, objDevRules)
                    GetAllDeviceRules = colReplaceRules
                ' The application server can move up to either product, and the Pro edition only
                ' to the site manager. Nothing maps back down.
                Case DeviceEnums.DeviceTypes.DevAppServer
                    colReplaceRules = New Dictionary(Of DeviceEnums.DeviceTypes, ReplaceRules)
                    objDevRules = New ReplaceRules(DevType, DeviceEnums.DeviceTypes.DevAppServerPro)
                    colReplaceRules.Add(objDevRules.NewDevType, objDevRules)
                    objDevRules = New ReplaceRules(DevType, DeviceEnums.DeviceTypes.DevSiteManager)
                    colReplaceRules.Add(objDevRules.NewDevType, objDevRules)
                    GetAllDeviceRules = colReplaceRules

                Case DeviceEnums.DeviceTypes.DevAppServerPro
                    colReplaceRules = New Dictionary(Of DeviceEnums.DeviceTypes, ReplaceRules)
                    objDevRules = New ReplaceRules(DevType, DeviceEnums.DeviceTypes.DevSiteManager)
                    colReplaceRules.Add(objDevRules.NewDevType, objDevRules)
                    GetAllDeviceRules = colReplaceRules

                Case Else
                    GetAllDeviceRules = Nothing
            End Select

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' Covers four targets. The two SpkrPlus variants get one-way channel mode, normal input config
    ''' and first-input auto destinations. The two OWSpkrPlus variants get only the channel mode,
    ''' and their input settings are left untouched.
    ''' </summary>
    Private Function GetGen2OWSpkrRules(ByVal DevType As DeviceEnums.DeviceTypes) As Dictionary(Of DeviceEnums.DeviceTypes, ReplaceRules)
        Dim colReplaceRules As Dictionary(Of DeviceEnums.DeviceTypes, VoipDeviceInfo.ReplaceRules)
        Dim objDevRules As VoipDeviceInfo.ReplaceRules

        colReplaceRules = New Dictionary(Of DeviceEnums.DeviceTypes, ReplaceRules)
        Try
            'The only candidates are other speakers. We need to set the channel Mode any input settings
            objDevRules = New ReplaceRules(DevType, DeviceEnums.DeviceTypes.DevSpkrPlus)
            objDevRules.AdjustChannelMode(DeviceEnums.ChannelModes.OneWay)
            objDevRules.AdjustInputConfig(DeviceEnums.InputConfigs.Normal)
            objDevRules.SetFirstInputAutoDests = True
            colReplaceRules.Add(objDevRules.NewDevType, objDevRules)

            objDevRules = New ReplaceRules(DevType, DeviceEnums.DeviceTypes.DevSpkrPlusIC)
            objDevRules.AdjustChannelMode(DeviceEnums.ChannelModes.OneWay)
            objDevRules.AdjustInputConfig(DeviceEnums.InputConfigs.Normal)
            objDevRules.SetFirstInputAutoDests = True
            colReplaceRules.Add(objDevRules.NewDevType, objDevRules)

            'See? Same replacements as before. We only change channel Mode, not the config
            objDevRules = New ReplaceRules(DevType, DeviceEnums.DeviceTypes.DevOWSpkrPlus)
            objDevRules.AdjustChannelMode(DeviceEnums.ChannelModes.OneWay)
            colReplaceRules.Add(objDevRules.NewDevType, objDevRules)

            objDevRules = New ReplaceRules(DevType, DeviceEnums.DeviceTypes.DevOWSpkrPlusIC)
            objDevRules.AdjustChannelMode(DeviceEnums.ChannelModes.OneWay)
            colReplaceRules.Add(objDevRules.NewDevType, objDevRules)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        ' The dictionary is returned even when an exception stopped the filling partway, so it
        ' holds only the rules added before the failure.
        Return colReplaceRules

    End Function

    ''' <summary>
    ''' Covers only the two SpkrPlus variants, which get the same settings as the one-way builder
    ''' except that the channel mode is Talkback.
    ''' </summary>
    Private Function GetGen2TBSpkrRules(ByVal DevType As DeviceEnums.DeviceTypes) As Dictionary(Of DeviceEnums.DeviceTypes, ReplaceRules)
        Dim colReplaceRules As Dictionary(Of DeviceEnums.DeviceTypes, VoipDeviceInfo.ReplaceRules)
        Dim objDevRules As VoipDeviceInfo.ReplaceRules

        colReplaceRules = New Dictionary(Of DeviceEnums.DeviceTypes, ReplaceRules)
        Try
            'The only candidates are other speakers. We need to set the channel Mode any input settings
            objDevRules = New ReplaceRules(DevType, DeviceEnums.DeviceTypes.DevSpkrPlus)
            objDevRules.AdjustChannelMode(DeviceEnums.ChannelModes.Talkback)
            objDevRules.AdjustInputConfig(DeviceEnums.InputConfigs.Normal)
            objDevRules.SetFirstInputAutoDests = True
            colReplaceRules.Add(objDevRules.NewDevType, objDevRules)

            objDevRules = New ReplaceRules(DevType, DeviceEnums.DeviceTypes.DevSpkrPlusIC)
            objDevRules.AdjustChannelMode(DeviceEnums.ChannelModes.Talkback)
            objDevRules.AdjustInputConfig(DeviceEnums.InputConfigs.Normal)
            objDevRules.SetFirstInputAutoDests = True
            colReplaceRules.Add(objDevRules.NewDevType, objDevRules)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return colReplaceRules

    End Function

End Class

''' <summary>
''' Indicates the rules for converting the type settings for a given device from an old type to a new type (say, from Station to Speaker)
''' </summary>
''' <remarks></remarks>
Public Class ReplaceRules
    Implements ICloneable
    ''' <summary>
    ''' -1 marks an unset type. It is what the parameterless constructor leaves in place, and
    ''' ReplaceAllowed rejects it.
    ''' </summary>
    Public Property OldDevType As DeviceEnums.DeviceTypes = -1
    Public Property NewDevType As DeviceEnums.DeviceTypes = -1
    ''' <summary>
    ''' ChannelMode below should be applied only when this flag is True. Its Talkback default
    ''' carries no meaning on its own.
    ''' </summary>
    Public Property SetChannelMode As Boolean = False
    Public Property ChannelMode As DeviceEnums.ChannelModes = DeviceEnums.ChannelModes.Talkback
    ''' <summary>
    ''' InputConfig below should be applied only when this flag is True. Its default of Unknown
    ''' means nothing was chosen.
    ''' </summary>
    Public Property SetInputConfig As Boolean = False
    Public Property InputConfig As DeviceEnums.InputConfigs = DeviceEnums.InputConfigs.Unknown
    ''' <summary>
    ''' Set directly rather than through an Adjust method, because it is a flag with no paired
    ''' value.
    ''' </summary>
    Public Property SetFirstInputAutoDests As Boolean = False

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sets only the two types, so every Set flag stays False until an Adjust method or a direct
    ''' assignment changes it.
    ''' </summary>
    Public Sub New(ByVal OldType As DeviceEnums.DeviceTypes, ByVal NewType As DeviceEnums.DeviceTypes)
        OldDevType = OldType
        NewDevType = NewType
    End Sub

    ''' <summary>
    ''' The private explicit implementation lets ICloneable callers get the same shallow copy as the
    ''' typed Clone.
    ''' </summary>
    Private Function CloneObject() As Object Implements System.ICloneable.Clone
        Return Clone()
    End Function

    Public Function Clone() As ReplaceRules
        Return DirectCast(Me.MemberwiseClone(), ReplaceRules)
    End Function

    ''' <summary>
    ''' Sets the flag together with the value, so a mode is never stored without being marked for
    ''' use.
    ''' </summary>
    Public Sub AdjustChannelMode(ByVal NewMode As DeviceEnums.ChannelModes)
        Me.SetChannelMode = True
        Me.ChannelMode = NewMode
    End Sub

    ''' <summary>
    ''' Like AdjustChannelMode, it pairs the value with its flag so that readers of the rule can
    ''' trust InputConfig whenever SetInputConfig is True.
    ''' </summary>
    Public Sub AdjustInputConfig(ByVal NewConfig As DeviceEnums.InputConfigs)
        Me.SetInputConfig = True
        Me.InputConfig = NewConfig
    End Sub

End Class
