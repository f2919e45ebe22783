Option Explicit On
Option Strict On
Option Infer On

Partial Public Class DeviceInfo

  ''' <summary>
  ''' Platform tags of the newer device platforms, which only talk over secure connections. The
  ''' older COLDFIRE and BLACKFIN platforms, and a blank tag, are not among them.
  ''' </summary>
  Private Shared ReadOnly NEXT_GEN_PLATFORMS As String() = {DeviceConstants.IMX_PLATFORM, DeviceConstants.OD_PLATFORM,
    DeviceConstants.MI_PLATFORM, DeviceConstants.DSPG_PLATFORM, DeviceConstants.RPI_PLATFORM}

  ''' <summary>
  ''' True when the tag names a next-generation platform. The comparison ignores case and
  ''' surrounding blanks; a blank or unknown tag gives False.
  ''' </summary>
  Public Shared Function IsNextGenPlatform(ByVal PlatformTag As String) As Boolean
    If String.IsNullOrWhiteSpace(PlatformTag) Then Return False
    Dim Tag As String = PlatformTag.Trim()
    For Each Plat As String In NEXT_GEN_PLATFORMS
      If String.Equals(Tag, Plat, StringComparison.OrdinalIgnoreCase) Then Return True
    Next
    Return False
  End Function

  ''' <summary>
  ''' Standard input functions (InputFuncsStnd values) an input of type InType may take on a
  ''' DevType device. Functions tied to a feature are offered only when FeatSet supports that
  ''' feature; with FeatSet Nothing only the functions of the device family are returned. Types
  ''' without standard inputs (hybrid, admin, clock gateway, servers, ...) get an empty list.
  ''' </summary>
  Public Shared Function GetStndInputFunctions(ByVal DevType As DeviceEnums.DeviceTypes, ByVal InType As DeviceEnums.InputTypes,
                                               ByVal FeatSet As FeatureSet) As List(Of Integer)
    Dim Funcs As New List(Of Integer)
    Dim OneWay As Boolean = False       'paging endpoints: audio on/off input
    Dim CallIn As Boolean = False       'call switch inputs
    Dim HasMic As Boolean = False       'talkback endpoints: push to page
    Dim Strobe As Boolean = False

    Try
      Select Case DevType
        Case DeviceEnums.DeviceTypes.DevPage, DeviceEnums.DeviceTypes.DevPageIC, DeviceEnums.DeviceTypes.DevPageAmped,
             DeviceEnums.DeviceTypes.DevOWSpkr, DeviceEnums.DeviceTypes.DevOWSpkrPlus, DeviceEnums.DeviceTypes.DevOWSpkrPlusIC,
             DeviceEnums.DeviceTypes.DevPagingServer, DeviceEnums.DeviceTypes.DevSign, DeviceEnums.DeviceTypes.DevSignIC
          OneWay = True
        Case DeviceEnums.DeviceTypes.DevOWSignSpkr, DeviceEnums.DeviceTypes.DevOWDualSignSpkr
          OneWay = True
          CallIn = True
        Case DeviceEnums.DeviceTypes.DevTBSpkr, DeviceEnums.DeviceTypes.DevSpkrPlus, DeviceEnums.DeviceTypes.DevSpkrPlusIC,
             DeviceEnums.DeviceTypes.DevEmergTower, DeviceEnums.DeviceTypes.DevEmergTowerIC, DeviceEnums.DeviceTypes.DevVideoDoor,
             DeviceEnums.DeviceTypes.DevTBGateway, DeviceEnums.DeviceTypes.DevSignSpkr, DeviceEnums.DeviceTypes.DevSignSpkrIC,
             DeviceEnums.DeviceTypes.DevDualSignSpkr
          CallIn = True
          HasMic = True
        Case DeviceEnums.DeviceTypes.DevStrobe
          Strobe = True
        Case Else
          Return Funcs
      End Select

      Select Case InType
        Case DeviceEnums.InputTypes.Normal
          If OneWay Then Funcs.Add(DeviceEnums.InputFuncsStnd.AudioOnOff)
          If CallIn Then
            Funcs.Add(DeviceEnums.InputFuncsStnd.CallSwitch)
            Funcs.Add(DeviceEnums.InputFuncsStnd.CallSwitchEmerg)
            Funcs.Add(DeviceEnums.InputFuncsStnd.CallSwitch904)
          End If
          Funcs.Add(DeviceEnums.InputFuncsStnd.ExtSupervision)
          If HasMic Then Funcs.Add(DeviceEnums.InputFuncsStnd.PushToPage)
          Funcs.Add(DeviceEnums.InputFuncsStnd.GroupSelect)
          If FeatSet IsNot Nothing Then
            If FeatSet.Supports(DeviceEnums.FeatureTypes.Inputs_VolumeUpDown) Then
              Funcs.Add(DeviceEnums.InputFuncsStnd.VolumeUp)
              Funcs.Add(DeviceEnums.InputFuncsStnd.VolumeDown)
            End If
            If FeatSet.Supports(DeviceEnums.FeatureTypes.SignCD_Main) Then Funcs.Add(DeviceEnums.InputFuncsStnd.Countdown)
            If FeatSet.Supports(DeviceEnums.FeatureTypes.GB_LockdownInput) Then Funcs.Add(DeviceEnums.InputFuncsStnd.Lockdown)
            If FeatSet.Supports(DeviceEnums.FeatureTypes.GB_StrobePriority) Then Strobe = True
          End If
          If Strobe Then
            Funcs.Add(DeviceEnums.InputFuncsStnd.PushToStrobe)
            Funcs.Add(DeviceEnums.InputFuncsStnd.ToggleStrobe)
            Funcs.Add(DeviceEnums.InputFuncsStnd.StrobeTimer)
          End If
          If FeatSet IsNot Nothing Then
            If FeatSet.Supports(DeviceEnums.FeatureTypes.SynApps_Input) Then Funcs.Add(DeviceEnums.InputFuncsStnd.SynAppsControl)
            If FeatSet.Supports(DeviceEnums.FeatureTypes.GB_CallAnswerInput) Then Funcs.Add(DeviceEnums.InputFuncsStnd.CallAnswer)
            If FeatSet.Supports(DeviceEnums.FeatureTypes.Inputs_DND) Then Funcs.Add(DeviceEnums.InputFuncsStnd.DoNotDisturb)
            If FeatSet.Supports(DeviceEnums.FeatureTypes.Inputs_SiteManager) Then Funcs.Add(DeviceEnums.InputFuncsStnd.SiteManager)
          End If
        Case DeviceEnums.InputTypes.Emergency
          If CallIn Then Funcs.Add(DeviceEnums.InputFuncsStnd.CallSwitchEmerg)
        Case DeviceEnums.InputTypes.VolumeUp
          Funcs.Add(DeviceEnums.InputFuncsStnd.VolumeUp)
        Case DeviceEnums.InputTypes.VolumeDown
          Funcs.Add(DeviceEnums.InputFuncsStnd.VolumeDown)
        Case DeviceEnums.InputTypes.Countdown
          Funcs.Add(DeviceEnums.InputFuncsStnd.Countdown)
        Case Else
          Return Funcs
      End Select
      ' Any typed input on these devices may also be switched off.
      Funcs.Add(DeviceEnums.InputFuncsStnd.NotActive)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return Funcs
  End Function

  ''' <summary>
  ''' Directories the tool uses on a device of this type. Types without a device file system of
  ''' their own (the Windows-hosted soft page and the web-only feature server) get empty
  ''' settings. No password is filled in here; those come from the user.
  ''' </summary>
  Private Function GetCommSettings(ByVal DevType As DeviceEnums.DeviceTypes) As DeviceEnums.COMM_SETTINGS
    Dim Comm As New DeviceEnums.COMM_SETTINGS

    Select Case DevType
      Case DeviceEnums.DeviceTypes.DevSoftPage, DeviceEnums.DeviceTypes.DevFeatureServer
        Return Comm
    End Select

    ' The tool logs in to the devices' administrator account.
    Comm.UserName = "root"
    Comm.TempDir = "/tmp"
    Comm.StorageDir = "/data"
    Comm.VariableDir = "/var"
    Comm.EtcDir = "/etc"
    Select Case DevType
      Case DeviceEnums.DeviceTypes.DevPageIC, DeviceEnums.DeviceTypes.DevSpkrPlusIC, DeviceEnums.DeviceTypes.DevOWSpkrPlusIC,
           DeviceEnums.DeviceTypes.DevSignIC, DeviceEnums.DeviceTypes.DevSignSpkrIC, DeviceEnums.DeviceTypes.DevEmergTowerIC
        Comm.InformaCastDir = "/data/informacast"
    End Select
    Return Comm
  End Function

End Class
