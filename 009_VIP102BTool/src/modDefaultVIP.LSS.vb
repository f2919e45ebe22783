'********************************************************************************************
'File Name:	  modDefaultVIP.LSS.vb
'Description: Default values of the LSS device records and the default resources of an accessory
'********************************************************************************************
Option Strict On
Imports VoipDataAccess.DataItemsLSS
Imports VoipDeviceInfo.LSSDevice

''' <summary>
''' InitDefaults overloads for the LSS resource and property records, in the manner of the others in
''' modDefaultVIP, and LssResource_BuildDefaultRecs, which makes the default resources of a newly
''' programmed accessory.
''' </summary>
Partial Module modDefaultVIP

    ''' <summary>
    ''' The dbLSSResource fields every resource shares: no place and no dial code or description yet.
    ''' </summary>
    Private Sub InitResourceDefaults(ByVal dbItem As dbLSSResource)
        dbItem.MacNum = ""
        dbItem.AccessoryNum = 0
        dbItem.ResourceIndex = 0
        dbItem.DialCode = ""
        dbItem.Description = ""
    End Sub

    Sub InitDefaults(ByVal dbItem As dbLSSInput)
        Try
            InitResourceDefaults(dbItem)
            dbItem.InputMode = LSSDeviceInfo.LSSInputModes.None
            dbItem.AlarmZone = 0
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Sub InitDefaults(ByVal dbItem As dbLSSRelay)
        Try
            InitResourceDefaults(dbItem)
            dbItem.RelayMode = LSSDeviceInfo.LSSRelayModes.Inactive
            dbItem.ActivateScenarioID = 0
            dbItem.TrackScenario = False
            dbItem.PulseSecs = 0
            dbItem.OffScenarioID = 0
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Sub InitDefaults(ByVal dbItem As dbLSSAudioInput)
        Try
            InitResourceDefaults(dbItem)
            dbItem.InputType = LSSDeviceInfo.LSSAudioInputTypes.Inactive
            dbItem.IsManPage = False
            dbItem.AntiFeedback = False
            dbItem.CodecType = VoipDeviceInfo.DeviceEnums.Codecs.G711
            dbItem.InVol = 0
            dbItem.Vox = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Sub InitDefaults(ByVal dbItem As dbLSSAudioOutput)
        Try
            InitResourceDefaults(dbItem)
            dbItem.CodecType = VoipDeviceInfo.DeviceEnums.Codecs.G711
            dbItem.OutVol = 0
            dbItem.Monitor = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Sub InitDefaults(ByVal dbItem As dbNAC)
        Try
            InitResourceDefaults(dbItem)
            dbItem.ControlMode = LSSDeviceInfo.LSSNacModes.Inactive
            dbItem.SyncProtocol = LSSDeviceInfo.LSSNacSyncProtocols.Generic
            dbItem.Pattern = LSSDeviceInfo.LSSNacPulsePatterns.Steady
            dbItem.AudibleDevices = False
            dbItem.VisualDevices = False
            dbItem.ActivateScenarioID = 0
            dbItem.TrackScenario = False
            dbItem.OffScenarioID = 0
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Sub InitDefaults(ByVal dbItem As dbZoneAnnunciator)
        Try
            InitResourceDefaults(dbItem)
            dbItem.Mode = LSSDeviceInfo.LSSZoneAnnunModes.None
            dbItem.GroupID = ""
            dbItem.MimicKey = LSSDeviceInfo.LSSZoneAnnunMimicKeys.None
            dbItem.SilenceAudibleOnly = False
            dbItem.ProgMode = LSSDeviceInfo.LSSZoneAnnunProgOps.None
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The property defaults match the values frmLssGeneral shows for a device without a record.
    ''' MainAccessory is the device board's accessory type (DeviceFeatures.LSSMainAccessory); no
    ''' property default depends on it.
    ''' </summary>
    Sub InitDefaults(ByVal dbItem As dbLSSProperty, ByVal MainAccessory As LSSDeviceInfo.LSSAccessoryTypes)
        Try
            dbItem.MacNum = ""
            dbItem.PanelInterface = LSSDeviceInfo.LSSPanelInterfaces.None
            dbItem.PanelProtocol = LSSDeviceInfo.LSSPanelProtocols.None
            dbItem.PanelIP = ""
            dbItem.PanelPort = LSSDeviceInfo.DEF_LSS_PANEL_PORT
            dbItem.PanelSerialFormat = LSSDeviceInfo.DEF_LSS_SERIAL_FORMAT
            dbItem.TrackPanelSilence = False
            dbItem.PulseFACPSilenceRelay = False
            dbItem.EvacAllMsgID = 0
            dbItem.EvacAllAudioGrp = ""
            dbItem.DisableManPageOnACFail = False
            dbItem.StopStreamOnPage = LSSDeviceInfo.DEF_LSS_STOP_STREAM
            dbItem.EndpointFunction = LSSDeviceInfo.LSSCtrlFunctions.None
            dbItem.CtrlPriority = LSSDeviceInfo.DEF_LSS_CTRL_PRIORITY
            dbItem.CtrlRequestTimeout = LSSDeviceInfo.DEF_LSS_CTRL_TIMEOUT
            dbItem.PrimACU = ""
            dbItem.DisplayAllEvents = LSSDeviceInfo.DEF_LSS_DISPLAY_ALL_EVENTS
            dbItem.UseTamperSwitch = False
            dbItem.UseKeyDisableSwitch = False
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds Count default records of ResourceType for one accessory, with resource indexes 1 to
    ''' Count. With an EndpointNum (above 0) each gets its dial code from the endpoint, accessory
    ''' and index; without one (0 or Nothing) the codes stay empty until the endpoint number is set.
    ''' Resources gets a new list whose items are of the resource type's own class. An unknown
    ''' resource type gives False and an empty list.
    ''' </summary>
    Function LssResource_BuildDefaultRecs(ByVal MacNum As String, ByVal AccessoryNum As Integer, _
                                          ByVal ResourceType As LSSDeviceInfo.LSSResourceTypes, ByVal Count As Integer, _
                                          ByVal EndpointNum As Integer, ByRef Resources As List(Of dbLSSResource)) As Boolean
        Try
            Resources = New List(Of dbLSSResource)
            For Index As Integer = 1 To Count
                Dim Rec As dbLSSResource
                Select Case ResourceType
                    Case LSSDeviceInfo.LSSResourceTypes.Input
                        Dim Item As New dbLSSInput
                        InitDefaults(Item)
                        Rec = Item
                    Case LSSDeviceInfo.LSSResourceTypes.Relay
                        Dim Item As New dbLSSRelay
                        InitDefaults(Item)
                        Rec = Item
                    Case LSSDeviceInfo.LSSResourceTypes.AudioInput
                        Dim Item As New dbLSSAudioInput
                        InitDefaults(Item)
                        Rec = Item
                    Case LSSDeviceInfo.LSSResourceTypes.AudioOutput
                        Dim Item As New dbLSSAudioOutput
                        InitDefaults(Item)
                        Rec = Item
                    Case LSSDeviceInfo.LSSResourceTypes.NAC
                        Dim Item As New dbNAC
                        InitDefaults(Item)
                        Rec = Item
                    Case LSSDeviceInfo.LSSResourceTypes.ZoneAnnunciator
                        Dim Item As New dbZoneAnnunciator
                        InitDefaults(Item)
                        Rec = Item
                    Case Else
                        Return False
                End Select
                Rec.MacNum = MacNum
                Rec.AccessoryNum = AccessoryNum
                Rec.ResourceIndex = Index
                If EndpointNum > 0 Then Rec.DialCode = LSSDialCodeSupport.BuildLSSDialCode(EndpointNum, AccessoryNum, Index)
                Resources.Add(Rec)
            Next
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            If Resources IsNot Nothing Then Resources.Clear()
            Return False
        End Try
    End Function

End Module
