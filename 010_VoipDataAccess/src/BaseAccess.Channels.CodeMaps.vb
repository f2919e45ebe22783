Imports System.Text
Imports VoipDataAccess.DataSupport.MiscSupport
Imports VoipDeviceInfo
''' <summary>
''' This is part of the BaseAccess Class.
''' </summary>
Partial Public Class BaseAccess
  Inherits AccessHost

#Region "CHANNELS Support"

  ''' <summary>
  ''' Resets every CHANNELS field of this box that the device type, feature set or version cannot
  ''' use. Returns False if any command fails or an exception is raised; RecsChanged comes from
  ''' PerformMultiCommands.
  ''' </summary>
  Public Function Channels_CleanFields(
                  ByVal MacNum As String,
                  ByVal DevType As Integer,
                  ByVal FeatSet As FeatureSet,
                  ByVal VersObj As Version,
                  ByVal NumChannels As Integer,
                  ByRef RecsChanged As Boolean
                  ) As Boolean

    Dim Cmd As String
    Dim Chan As Integer
    Dim BoolValue As Boolean
    Dim SuccessFlag As Boolean
    Dim MacMatch As String
    Dim ChanMatch As String

    Try

      'Set our starting point
      SuccessFlag = True
      RecsChanged = False

      'Fix the MacNum
      MacMatch = FixString(MacNum)

      ' Every command added below has a WHERE guard so that it only touches rows that still differ
      ' from the value being written. Rows already at that value are left alone.
      Dim CmdList As New List(Of String)
      Dim OneWayMode As VoipDeviceInfo.DeviceEnums.OneWayModes

      'Get the one-way behavior mode
      OneWayMode = DEVINFO(DevType).OneWayMode

      'We use different criteria depending on the initial one way mode
      If OneWayMode <> DeviceEnums.OneWayModes.FixedTB And OneWayMode <> DeviceEnums.OneWayModes.ChannelSpecific Then
        'Do we support One Way Toggle?
        If Not DEVINFO(DevType).AllowOneWayToggle(VersObj) Then
          'No, remove all use of the one way flag
          Cmd = "UPDATE CHANNELS SET OneWayFlag=" & FixBool(False) & " WHERE (MacNum='" & MacMatch & "') AND " & BoolCond("OneWayFlag", True)
          CmdList.Add(Cmd)
        End If
      End If

      If Not DEVINFO(DevType).HasChannelFwdBusy Then
        Cmd = "UPDATE CHANNELS SET fwdbusy='' WHERE (MacNum='" & MacMatch & "') AND (fwdbusy <> '')"
        CmdList.Add(Cmd)
      End If

      'Fix FwdNoAnswer field
      If Not DEVINFO(DevType).ChannelFwdNoAnswer.HasFeature(FeatSet, VersObj) Then
        ' numrings is reset together with fwdnoanswer. A row is updated if either field differs,
        ' so a leftover ring count alone is enough to change it.
        Cmd = "UPDATE CHANNELS SET fwdnoanswer='', numrings=" & DefaultConstants.DEF_NUM_RINGS & " WHERE (MacNum='" & MacMatch & "') AND ((fwdnoanswer <> '') OR (numrings <> " & DefaultConstants.DEF_NUM_RINGS & "))"
        CmdList.Add(Cmd)
      End If

      'Fix the no answer forward timeout
      If Not DEVINFO(DevType).ChannelNoFwdTimeout.HasFeature(FeatSet, VersObj) Then
        Cmd = "UPDATE CHANNELS SET NoFwdTimeout=" & DefaultConstants.DEF_NO_FWD_TIMEOUT & " WHERE (MacNum='" & MacMatch & "') AND (NoFwdTimeout <> " & DefaultConstants.DEF_NO_FWD_TIMEOUT & ")"
        CmdList.Add(Cmd)
      End If

      'Fix the Channel CID fields
      If Not DEVINFO(DevType).AllowChannelCID(FeatSet, VersObj) Then
        Cmd = "UPDATE CHANNELS SET cidname='', cidnumber='' WHERE (MacNum='" & MacMatch & "') AND ((cidname <> '') OR (cidnumber <> ''))"
        CmdList.Add(Cmd)
      End If

      'Codec field
      If Not DEVINFO(DevType).HasChannelCodec Then
        Cmd = "UPDATE CHANNELS SET codectype=" & CInt(DefaultConstants.DEF_CODEC_TYPE) & " WHERE (MacNum='" & MacMatch & "') AND (codectype <> " & CInt(DefaultConstants.DEF_CODEC_TYPE) & ")"
        CmdList.Add(Cmd)
      End If

      'DNDOvrd Field
      If Not DEVINFO(DevType).HasChannelDNDOverride Then
        Cmd = "UPDATE CHANNELS SET dndoverride=" & DefaultConstants.DEF_DND_OVERRIDE & " WHERE (MacNum='" & MacMatch & "') AND (dndoverride <> " & DefaultConstants.DEF_DND_OVERRIDE & ")"
        CmdList.Add(Cmd)
      End If

      'PrivacyTone field
      If Not DEVINFO(DevType).HasChannelPrivacyTone Then
        ' The target is the device's default, not a fixed False. The guard uses the opposite value
        ' so only rows holding the other setting change.
        BoolValue = DEVINFO(DevType).DefaultPrivacyTone
        Cmd = "UPDATE CHANNELS SET privacytone=" & FixBool(BoolValue) & " WHERE (MacNum='" & MacMatch & "') AND " & BoolCond("privacytone", Not BoolValue)
        CmdList.Add(Cmd)
      End If

      'VOX field
      If Not DEVINFO(DevType).HasChannelVOX Then
        Cmd = "UPDATE CHANNELS SET vox=" & FixBool(False) & " WHERE (MacNum='" & MacMatch & "') AND " & BoolCond("vox", True)
        CmdList.Add(Cmd)
      End If

      'PreAnnounce field
      If Not DEVINFO(DevType).ChannelPreAnnounce.HasFeature(VersObj) Then
        ' Unlike most fields here, an unsupported PreAnnounce is forced on (True), not off.
        ' RingbackTone below follows the same rule.
        Cmd = "UPDATE CHANNELS SET PreAnnounce=" & FixBool(True) & " WHERE (MacNum='" & MacMatch & "') AND " & BoolCond("PreAnnounce", False)
        CmdList.Add(Cmd)
      End If

      If Not DEVINFO(DevType).ChannelRingbackTone.HasFeature(VersObj) Then
        Cmd = "UPDATE CHANNELS SET RingbackTone=" & FixBool(True) & " WHERE (MacNum='" & MacMatch & "') AND " & BoolCond("RingbackTone", False)
        CmdList.Add(Cmd)
      End If

      'IncompleteMsg field
      If Not DEVINFO(DevType).ChannelIncompleteMsg.HasFeature(VersObj) Then
        Cmd = "UPDATE CHANNELS SET IncompleteMsg=" & FixBool(False) & " WHERE (MacNum='" & MacMatch & "') AND " & BoolCond("IncompleteMsg", True)
        CmdList.Add(Cmd)
      End If

      'AuxInput field
      If Not DEVINFO(DevType).ChannelAuxInput.HasFeature(VersObj) Then
        Cmd = "UPDATE CHANNELS SET AuxInput=" & FixBool(False) & " WHERE (MacNum='" & MacMatch & "') AND " & BoolCond("AuxInput", True)
        CmdList.Add(Cmd)
      End If

      'Timer fields
      If Not DEVINFO(DevType).ChannelTimers.HasFeature(VersObj) Then
        Chan = DEVINFO(DevType).DefaultIdleTimeout
        ' Rows holding 0 are excluded, so a zero IdleTimeout survives. Only nonzero values that
        ' differ from the device default are reset.
        Cmd = "UPDATE CHANNELS SET IdleTimeout=" & Chan & " WHERE (MacNum='" & MacMatch & "') AND (IdleTimeout <> " & Chan & ") AND (IdleTimeout <> " & 0 & ")"
        CmdList.Add(Cmd)

        Chan = DEVINFO(DevType).DefaultCallTimer
        ' Same rule as IdleTimeout: a CallTimer of 0 is kept.
        Cmd = "UPDATE CHANNELS SET CallTimer=" & Chan & " WHERE (MacNum='" & MacMatch & "') AND (CallTimer <> " & Chan & ") AND (CallTimer <> " & 0 & ")"
        CmdList.Add(Cmd)

      End If

      'AutoAnswer field
      If Not DEVINFO(DevType).ChannelAutoAnswer.HasFeature(VersObj) Then
        Cmd = "UPDATE CHANNELS SET AutoAnswer=" & FixBool(False) & " WHERE (MacNum='" & MacMatch & "') AND " & BoolCond("AutoAnswer", True)
        CmdList.Add(Cmd)
      End If

      'DisableSpkr field
      If Not DEVINFO(DevType).ChannelDisableSpeaker.HasFeature(VersObj) Then
        Cmd = "UPDATE CHANNELS SET DisableSpeaker=" & FixBool(False) & " WHERE (MacNum='" & MacMatch & "') AND " & BoolCond("DisableSpeaker", True)
        CmdList.Add(Cmd)
      End If

      'AutoDTMF field
      If Not DEVINFO(DevType).ChannelAutoDTMF.HasFeature(VersObj) Then
        Cmd = "UPDATE CHANNELS SET AutoDTMF='' WHERE (MacNum='" & MacMatch & "') AND (AutoDTMF <> '')"
        CmdList.Add(Cmd)
      End If

      'AnalogFailover field
      If Not DEVINFO(DevType).SIPAnalogFailover.HasFeature(FeatSet, VersObj) Then
        Cmd = "UPDATE CHANNELS SET AnalogFailover=" & FixBool(False) & " WHERE (MacNum='" & MacMatch & "') AND " & BoolCond("AnalogFailover", True)
        CmdList.Add(Cmd)
      End If

      'Extension Status fields
      If Not DEVINFO(DevType).AllowCallStatusEndPoint(FeatSet, VersObj) Then
        ' Matches rows where either ExtStatusEnabled is set or a nonzero bank ID remains, and
        ' clears both in one statement.
        Cmd = "UPDATE CHANNELS SET ExtStatusEnabled=" & FixBool(False) & ", ExtStatusBankID=" & DefaultConstants.DEF_EXT_STATUS_BANK & _
                                  " WHERE (MacNum='" & MacMatch & "') AND " & _
                                  "(" & BoolCond("ExtStatusEnabled", True) & " OR (ExtStatusBankID <> " & DefaultConstants.DEF_EXT_STATUS_BANK & "))"
        CmdList.Add(Cmd)
      End If

      'Audio Status Client fields
      If Not DEVINFO(DevType).AudioStatus.HasFeature(FeatSet, VersObj) Then
        Cmd = "UPDATE CHANNELS SET AudioStatusEnabled=" & FixBool(False) & _
              ", AudioStatusAddress='', AudioStatusPort=" & DefaultConstants.DEF_AUDIO_STATUS_PORT & ", AudioStatusExtID='' WHERE " & _
              "(MacNum='" & MacMatch & "') AND " & _
              "(" & BoolCond("AudioStatusEnabled", True) & _
              " OR (AudioStatusAddress <> '') OR (AudioStatusPort <> " & DefaultConstants.DEF_AUDIO_STATUS_PORT & ")" & _
              " OR (AudioStatusExtID <> ''))"
        CmdList.Add(Cmd)
      End If

      'Stealth Channel fields
      If Not DEVINFO(DevType).AllowStealthMode(FeatSet, VersObj) Then
        Cmd = "UPDATE CHANNELS SET StealthEnable=" & FixBool(False) & ", StealthPassword='' WHERE (MacNum='" & MacMatch & "') AND " & _
              "(" & BoolCond("StealthEnable", True) & " OR (StealthPassword <> ''))"
        CmdList.Add(Cmd)
      End If

      'RingTones field
      If Not DEVINFO(DevType).RingTones.HasFeature(FeatSet, VersObj) Then
        Cmd = "UPDATE CHANNELS SET RingToneValue=" & DefaultConstants.DEF_RING_TONE_VALUE & " WHERE (MacNum='" & MacMatch & "') AND (RingToneValue <> " & DefaultConstants.DEF_RING_TONE_VALUE & ")"
        CmdList.Add(Cmd)
      End If

      'RingToneVolume field
      If Not FeatSet.Supports(DeviceEnums.FeatureTypes.VolOffset_RingTone) Then
        Cmd = "UPDATE CHANNELS SET RingToneVolume=" & DefaultConstants.DEF_RING_TONE_VOL & " WHERE (MacNum='" & MacMatch & "') AND (RingToneVolume <> " & DefaultConstants.DEF_RING_TONE_VOL & ")"
        CmdList.Add(Cmd)
      End If

      'RingbackVolume field
      If Not FeatSet.Supports(DeviceEnums.FeatureTypes.VolOffset_Ringback) Then
        Cmd = "UPDATE CHANNELS SET RingbackVolume=" & DefaultConstants.DEF_RINGBACK_VOL & " WHERE (MacNum='" & MacMatch & "') AND (RingbackVolume <> " & DefaultConstants.DEF_RINGBACK_VOL & ")"
        CmdList.Add(Cmd)
      End If

      'PrivacyVolume field
      If Not FeatSet.Supports(DeviceEnums.FeatureTypes.VolOffset_Privacy) Then
        Cmd = "UPDATE CHANNELS SET PrivacyVolume=" & DefaultConstants.DEF_PRIVACY_VOL & " WHERE (MacNum='" & MacMatch & "') AND (PrivacyVolume <> " & DefaultConstants.DEF_PRIVACY_VOL & ")"
        CmdList.Add(Cmd)
      End If

      'PreAnnVolume field
      If Not FeatSet.Supports(DeviceEnums.FeatureTypes.VolOffset_PreAnn) Then
        Cmd = "UPDATE CHANNELS SET PreAnnVolume=" & DefaultConstants.DEF_PREANN_VOL & " WHERE (MacNum='" & MacMatch & "') AND (PreAnnVolume <> " & DefaultConstants.DEF_PREANN_VOL & ")"
        CmdList.Add(Cmd)
      End If

      'DTMF Enable field
      If Not DEVINFO(DevType).ChannelDTMFTone.HasFeature(FeatSet, VersObj) Then
        Cmd = "UPDATE CHANNELS SET DTMFTone=" & FixBool(False) & " WHERE (MacNum='" & MacMatch & "') AND " & BoolCond("DTMFTone", True)
        CmdList.Add(Cmd)
      End If

      'DisableCallQueue field
      If Not DEVINFO(DevType).DisableCallQueue.HasFeature(FeatSet, VersObj) Then
        Cmd = "UPDATE CHANNELS SET DisableCallQueue=" & FixBool(False) & " WHERE (MacNum='" & MacMatch & "') AND " & BoolCond("DisableCallQueue", True)
        CmdList.Add(Cmd)
      End If

      'SecondarySpeaker field
      If Not DEVINFO(DevType).SecondarySpeaker.HasFeature(FeatSet, VersObj) Then
        Cmd = "UPDATE CHANNELS SET SecondarySpeaker=" & FixBool(False) & " WHERE (MacNum='" & MacMatch & "') AND " & BoolCond("SecondarySpeaker", True)
        CmdList.Add(Cmd)
      End If

      'Channel Supervision fields

      Dim HasSerialCards As Boolean = DEVINFO(DevType).HasSerialCards

      ' On device types with serial cards, all supervision fields are left untouched by this
      ' method.
      If Not HasSerialCards Then
        If Not DEVINFO(DevType).HasSpkrSupervision(FeatSet, VersObj) Then
          Cmd = "UPDATE CHANNELS SET Supervised=" & FixBool(False) & " WHERE (MacNum='" & MacMatch & "') AND " & BoolCond("Supervised", True)
          CmdList.Add(Cmd)
        End If

        Dim HasMain As Boolean = DEVINFO(DevType).LineSuper_Main.HasFeature(FeatSet, VersObj)
        BoolValue = DEVINFO(DevType).LineSuper_Self.HasFeature(FeatSet, VersObj)
        If Not HasMain Then
          Cmd = "UPDATE CHANNELS SET SupLogMsg='', SupRptInterval=0, SupExtDialCode='' WHERE " & _
                "(MacNum='" & MacMatch & "') AND ((SupLogMsg <> '') OR (SupRptInterval <> 0) OR (SupExtDialCode <> ''))"
          CmdList.Add(Cmd)
        End If

        ' SupTestTime is cleared if either main or self line supervision is missing. SupLogMsg and
        ' the other fields above depend on main supervision alone.
        If (Not HasMain) Or (Not BoolValue) Then
          ' Both empty and '0333' values are excluded from the update, so those rows stay as they
          ' are.
          Cmd = "UPDATE CHANNELS SET SupTestTime='' WHERE (MacNum='" & MacMatch & "') AND (SupTestTime <> '') AND (SupTestTime <> '0333')"
          CmdList.Add(Cmd)
        End If

      End If

      ' A device type with no auto destination clears both fields on every channel. Otherwise only
      ' the channels that fail ChannelHasAutoDest are cleared.
      If Not DEVINFO(DevType).HasChannelAutoDest Then
        Cmd = "UPDATE CHANNELS SET autodestination='', secautodestination='' WHERE " & _
              "(MacNum='" & MacMatch & "') AND ((autodestination <> '') OR (secautodestination <> ''))"
        CmdList.Add(Cmd)

      ElseIf NumChannels > 0 Then

        ' With NumChannels of 0 or less this branch is skipped, and no per-channel clearing
        ' happens.
        Dim DestChannels As New List(Of Integer)

        'Check for single or dual autodest
        For Chan = 0 To NumChannels - 1
          If Not DEVINFO(DevType).ChannelHasAutoDest(Chan, FeatSet, VersObj) Then
            DestChannels.Add(Chan)
          End If
        Next

        ' If every channel supports auto destination, no command is added.
        If DestChannels.Count > 0 Then
          ChanMatch = Build_FieldMatchCond("Channel", DestChannels)
          Cmd = "UPDATE CHANNELS SET autodestination='', secautodestination='' WHERE " & _
                "(MacNum='" & MacMatch & "') AND ((autodestination <> '') OR (secautodestination <> '')) AND " & ChanMatch
          CmdList.Add(Cmd)
        End If
      End If

      ' Runs independently of the auto destination block above. It may target rows that block
      ' already cleared, but the guard keeps them from being rewritten.
      If Not DEVINFO(DevType).ChannelSecAutoDest.HasFeature(FeatSet, VersObj) Then
        Cmd = "UPDATE CHANNELS SET secautodestination='' WHERE " & _
              "(MacNum='" & MacMatch & "') AND (secautodestination <> '')"
        CmdList.Add(Cmd)
      End If

      'Run the commands
      If Not PerformMultiCommands(CmdList, RecsChanged) Then
        SuccessFlag = False
      End If

      'Return our success/failure state
      Return SuccessFlag

    Catch ex As Exception

      ' On an exception RecsChanged stays False, even if some commands had already run.
      Trace.WriteLine(ex.ToString)
      Return False

    End Try

  End Function

  ''' <summary>
  ''' Clears OldCode from one channel of one box and marks the box as needing an update if any row
  ''' changed.
  ''' </summary>
  Public Function Channels_ClearCode(
                  ByVal MacNum As String,
                  ByVal Channel As Integer,
                  ByVal OldCode As String) As Boolean

    Dim Cmd As String
    Dim FilterSpec As String
    Dim Changed, SuccessFlag As Boolean

    Try

      'Set our starting point
      SuccessFlag = True

      'Make sure we don't have invalid values
      If (MacNum.Length = 0) Or (OldCode.Length = 0) Or (Channel < 0) Then
        SuccessFlag = False
      Else

        'Create our list of SQL commands
        Dim CmdList As New List(Of String)

        FilterSpec = String.Format("(MacNum='{0}') AND (Channel={1}) AND (dialcode='{2}')", FixString(MacNum), Channel, FixString(OldCode))
        ' This must run before the plain clear. Once dialcode is blank, it can no longer be
        ' compared with cidnumber. cidnumber is only cleared when it held the same code.
        Cmd = "UPDATE CHANNELS SET dialcode='', cidnumber='' WHERE (dialcode=cidnumber) AND " & FilterSpec
        CmdList.Add(Cmd)

        ' Catches the rows the first command skipped, where cidnumber differs from the code.
        Cmd = "UPDATE CHANNELS SET dialcode='' WHERE " & FilterSpec
        CmdList.Add(Cmd)

        'Run the commands
        If Not PerformMultiCommands(CmdList, Changed) Then
          SuccessFlag = False
        End If

        'Make sure we trigger an "UpdateRequired" flag for this admin
        If Changed Then
          ' Runs whenever rows changed, even if PerformMultiCommands reported a failure.
          If Not Boxes_SetUpdateRequired(True, MacNum) Then
            SuccessFlag = False
          End If
        End If
      End If

      'Return our results
      Return SuccessFlag

    Catch ex As Exception

      Trace.WriteLine(ex.ToString)
      Return False

    End Try

  End Function

  ''' <summary>
  ''' Used by the program to determine if any Code Mappings using a selected CODE exist
  ''' </summary>
  ''' <param name="DialCode">The CODE being looked for</param>
  ''' <returns>Boolean</returns>
  Public Function Channels_CodeMappingsExist(IsVirtual As Boolean, ByVal DialCode As String) As Boolean

    Dim Cmd As String
    Dim CondStr As String
    Dim Found As Boolean
    Dim ValueList As List(Of Integer)

    CondStr = ""

    Try

      'Set our starting point
      Found = False

      'Make sure we have a valid CODE
      If Not String.IsNullOrWhiteSpace(DialCode) Then

        ' Only non-blank codes get here. A null, empty or whitespace code returns False without
        ' any query.
        DialCode = FixString(DialCode)

        ' Each check runs only while nothing is found yet, so the first match ends the search.
        ' With IsVirtual set, only the RELAYS848, INPUTS848 and RELAYGROUPMEMS checks run.
        If Not Found And Not IsVirtual Then
          'Look in the CHANNELS table
          Cmd = "SELECT COUNT(*) FROM CHANNELS WHERE (autodestination='" & DialCode & "') OR (secautodestination='" & DialCode & "') OR (fwdbusy='" & DialCode & "') or (fwdnoanswer='" & DialCode & "')"
          If ExecuteIntQuery(Cmd) > 0 Then Found = True
        End If

        If Not Found And Not IsVirtual Then

          Cmd = "SELECT COUNT(*) FROM INPUTS WHERE (DestCode='" & DialCode & "') AND (function=" & CInt(DeviceEnums.InputFuncsStnd.ExtSupervision) & ")"
          If ExecuteIntQuery(Cmd) > 0 Then Found = True

        End If

        If Not Found And Not IsVirtual Then
          Cmd = "SELECT COUNT(*) FROM CHANNELS WHERE (SupExtDialCode='" & DialCode & "')"
          If ExecuteIntQuery(Cmd) > 0 Then Found = True
        End If

        If Not Found And Not IsVirtual Then
          Cmd = "SELECT COUNT(*) FROM INPUTCHANNELS WHERE (SupExtDialCode='" & DialCode & "')"
          If ExecuteIntQuery(Cmd) > 0 Then Found = True
        End If

        If Not Found And Not IsVirtual Then
          Cmd = "SELECT COUNT(*) FROM PROPERTIES WHERE (GfSupExtDialCode='" & DialCode & "')"
          If ExecuteIntQuery(Cmd) > 0 Then Found = True
        End If

        If Not Found And Not IsVirtual Then

          Cmd = "SELECT COUNT(*) FROM INPUTS WHERE (ValAuto='" & DialCode & "') OR (ValSec='" & DialCode & "')"
          If ExecuteIntQuery(Cmd) > 0 Then Found = True

        End If

        If Not Found And Not IsVirtual Then

          'Look in the HUNTGROUPS table
          Cmd = "SELECT COUNT(*) FROM HUNTGROUPS WHERE (DialCode='" & DialCode & "')"
          If ExecuteIntQuery(Cmd) > 0 Then Found = True

        End If

        If Not Found And Not IsVirtual Then

          'Look in the DEVSUPERITEMS table
          Cmd = "SELECT COUNT(*) FROM DEVSUPERITEMS WHERE (ItemText='" & DialCode & "') AND (ItemType=" & CInt(DeviceEnums.DevSuperModes.DialCode) & ")"
          If ExecuteIntQuery(Cmd) > 0 Then Found = True

        End If

        If Not Found And Not IsVirtual Then

          'Check SIP intercom speed-dial codes
          Cmd = "SELECT COUNT(*) FROM SIPINTERCOM WHERE (DialCode='" & DialCode & "')"
          If ExecuteIntQuery(Cmd) > 0 Then Found = True

        End If

        ' FollowFormat 0 always counts. Virtual adds 7; otherwise 1, 2 and 5 are added.
        If Not Found Then

          'RELAYS848 table
          'Look at the FOLLOW field
          ValueList = New List(Of Integer)
          ValueList.Add(0)

          If IsVirtual Then
            ValueList.Add(7)
          Else
            ValueList.Add(1)
            ValueList.Add(2)
            ValueList.Add(5)
          End If

          CondStr = Build_FieldMatchCond("FollowFormat", ValueList)

          Cmd = "SELECT COUNT(*) FROM RELAYS848 WHERE (FollowCode='" & DialCode & "') AND " & CondStr
          If ExecuteIntQuery(Cmd) > 0 Then Found = True

        End If

        ' This block only builds CondStr, which the INPUTS848 and RELAYGROUPMEMS queries below
        ' reuse. It must stay ahead of them. DestFormat 0 always counts; virtual adds 7, otherwise
        ' 1, 2 and 4.
        If Not Found Then

          'Look at the DESTCODE field
          ValueList = New List(Of Integer)
          ValueList.Add(0)

          If IsVirtual Then
            ValueList.Add(7)
          Else
            ValueList.Add(1)
            ValueList.Add(2)
            ValueList.Add(4)
          End If

          CondStr = Build_FieldMatchCond("DestFormat", ValueList)

        End If

        If Not Found Then

          'Look in the INPUTS848 table
          Cmd = "SELECT COUNT(*) FROM INPUTS848 WHERE (DestCode='" & DialCode & "') AND " & BoolCond("DestGroup", False) & " AND " & CondStr
          If ExecuteIntQuery(Cmd) > 0 Then Found = True

        End If

        If Not Found Then

          'Look in the RELAYGROUPMEMS table
          Cmd = "SELECT COUNT(*) FROM RELAYGROUPMEMS WHERE (DestCode='" & DialCode & "') AND " & CondStr
          If ExecuteIntQuery(Cmd) > 0 Then Found = True

        End If

      End If

      Return Found

    Catch ex As Exception

      Trace.WriteLine(ex.ToString)
      ' The search stopped early, so the remaining tables were not checked. The code is reported
      ' as in use.
      Return True

    End Try

  End Function

  ''' <summary>
  ''' Obtains a list of codes used to define channel/input routing (Code Mapping features)
  ''' </summary>
  ''' <returns>Command string</returns>
  Private Function Channels_GetCodeMapSQL() As String
    ' Empty MacNum and DialCode mean all boxes and any non-blank code.
    Return Channels_GetCodeMapSQL(String.Empty, String.Empty)
  End Function

  ''' <summary>
  ''' Obtains a list of codes used to define channel/input routing (Code Mapping features) for a given box
  ''' </summary>
  ''' <param name="MacNum">MAC of box to search; blank indicates all boxes</param>
  ''' <returns>Command string</returns>
  Private Function Channels_GetCodeMapSQL(MacNum As String) As String
    Return Channels_GetCodeMapSQL(MacNum, String.Empty)
  End Function

  ''' <summary>
  ''' Creates a UNION call that links code maps to a specific value, or any code present
  ''' </summary>
  ''' <param name="MacNum">[Optional] MAC of box to pull from; blank indicates all boxes.</param>
  ''' <param name="DialCode">[Optional] Code to search for; blank indicates any code.</param>
  ''' <returns>Command string</returns>
  Private Function Channels_GetCodeMapSQL(MacNum As String, DialCode As String) As String

    'This function contains all versions of the MAPPEDCODES SQL query
    'You can find MAPPEDCODES in a block of code used to extract all used codes for both a given box and all boxes.
    'This should be the only place to find those lists and any edits should be made here.

    Dim Cmd, ValueStr, Mac1Str, Mac2Str As String

    'Create our command builder
    Dim SQL As New Text.StringBuilder(3000)

    'Check MacNum
    If String.IsNullOrWhiteSpace(MacNum) Then

      'Blank MacNum value means we want this command for all boxes
      Mac1Str = String.Empty
      Mac2Str = String.Empty

    Else

      'Filter by MacNum
      'Code Mapping (Extended Relay Action) needs two filters so we set them up both at once
      'Mac1Str is used by all items in the list except the RELAYGROUPMEMS query.
      '   This is used to filter records where the field scanned uses a direct match.
      '
      'Mac2Str is used for the RELAYGROUPMEMS query.
      '   That query joins BOXES and RELAYGROUPMEMS, so the MacNum filter is applied to the BOXES table.

      Mac1Str = String.Format(" AND (MacNum='{0}')", FixString(MacNum))
      Mac2Str = String.Format(" AND (BOXES.MacNum='{0}')", FixString(MacNum))

    End If

    'Check DialCode
    If String.IsNullOrWhiteSpace(DialCode) Then
      'We want all codes to match

      ValueStr = " <> ''"

    Else

      ValueStr = String.Format("='{0}'", FixString(DialCode))

    End If

    'Add to the SQL string

    SQL.Append("(")

    'List 1:  CIDRINGING Table (Destination in CIDRINGING)
    Cmd = String.Format("SELECT MacNum, Destination AS MappedCode FROM CIDRINGING WHERE (Destination{0}){1}", ValueStr, Mac1Str)
    SQL.Append(Cmd)

    ' UNION, not UNION ALL, so the same MacNum and code pair reported by several tables appears
    ' once.
    SQL.Append(" UNION ")

    'List 2:  CODETRANS table (Destination in CODETRANS)
    Cmd = String.Format("SELECT MacNum, Destination AS MappedCode FROM CODETRANS WHERE (Destination{0}){1}", ValueStr, Mac1Str)
    SQL.Append(Cmd)

    SQL.Append(" UNION ")

    'List 3: CHANNELS table - autodestination fields
    Cmd = String.Format("SELECT MacNum, autodestination AS MappedCode FROM CHANNELS WHERE (autodestination{0}){1}", ValueStr, Mac1Str)
    SQL.Append(Cmd)

    SQL.Append(" UNION ")

    'List 4: CHANNELS table - SECAUTODEST Data
    Cmd = String.Format("SELECT MacNum, secautodestination AS MappedCode FROM CHANNELS WHERE (secautodestination{0}){1}", ValueStr, Mac1Str)
    SQL.Append(Cmd)

    SQL.Append(" UNION ")

    'STEP 1D:  CHANNELS table - used by fwdbusy Field
    Cmd = String.Format("SELECT MacNum, fwdbusy AS MappedCode FROM CHANNELS WHERE (fwdbusy{0}){1}", ValueStr, Mac1Str)
    SQL.Append(Cmd)

    SQL.Append(" UNION ")

    'List 5: CHANNELS table - fwdnoanswer fields
    Cmd = String.Format("SELECT MacNum, fwdnoanswer AS MappedCode FROM CHANNELS WHERE (fwdnoanswer{0}){1}", ValueStr, Mac1Str)
    SQL.Append(Cmd)

    SQL.Append(" UNION ")

    'List 6: CHANNELS table - SupExtDialCode Data 
    Cmd = String.Format("SELECT MacNum, SupExtDialCode AS MappedCode FROM CHANNELS WHERE (SupExtDialCode{0}){1}", ValueStr, Mac1Str)
    SQL.Append(Cmd)

    SQL.Append(" UNION ")

    'List 7: INPUTCHANNELS table - SupExtDialCode Data
    Cmd = String.Format("SELECT MacNum, SupExtDialCode AS MappedCode FROM INPUTCHANNELS WHERE (SupExtDialCode{0}){1}", ValueStr, Mac1Str)
    SQL.Append(Cmd)

    SQL.Append(" UNION ")

    'List 8: PROPERTIES table
    Cmd = String.Format("SELECT MacNum, GfSupExtDialCode AS MappedCode FROM PROPERTIES WHERE (GfSupExtDialCode{0}){1}", ValueStr, Mac1Str)
    SQL.Append(Cmd)

    SQL.Append(" UNION ")

    'List 9: INPUTS table
    Cmd = String.Format("SELECT MacNum, ValAuto AS MappedCode FROM INPUTS WHERE (ValAuto{0}){1}", ValueStr, Mac1Str)
    SQL.Append(Cmd)

    SQL.Append(" UNION ")

    Cmd = String.Format("SELECT MacNum, ValSec AS MappedCode FROM INPUTS WHERE (ValSec{0}){1}", ValueStr, Mac1Str)
    SQL.Append(Cmd)

    SQL.Append(" UNION ")

    'List 10: INPUTS table - DestCode field
    Cmd = String.Format("SELECT MacNum, DestCode AS MappedCode FROM INPUTS WHERE (DestCode{0}){1}", ValueStr, Mac1Str)
    SQL.Append(Cmd)

    SQL.Append(" UNION ")

    'List 11: HUNTGROUPS table
    Cmd = String.Format("SELECT MacNum, DialCode AS MappedCode FROM HUNTGROUPS WHERE (DialCode{0}){1}", ValueStr, Mac1Str)
    SQL.Append(Cmd)

    SQL.Append(" UNION ")

    'List 12: DEVSUPERITEMS table
    Cmd = String.Format("SELECT MacNum, ItemText AS MappedCode FROM DEVSUPERITEMS WHERE (ItemType=" & CInt(DeviceEnums.DevSuperModes.DialCode) & ") AND (ItemText{0}){1}", ValueStr, Mac1Str)
    SQL.Append(Cmd)

    SQL.Append(" UNION ")

    'List 13: 848 INPUTS
    Cmd = String.Format("SELECT MacNum, DestCode AS MappedCode FROM INPUTS848 WHERE " & BoolCond("DestGroup", False) & " AND (DestCode{0}){1}", ValueStr, Mac1Str)
    SQL.Append(Cmd)

    SQL.Append(" UNION ")

    'List 14: 848 RELAYS
    Cmd = String.Format("SELECT MacNum, FollowCode AS MappedCode FROM RELAYS848 WHERE (FollowCode <> 'OFF') AND (FollowCode{0}){1}", ValueStr, Mac1Str)
    SQL.Append(Cmd)

    ' Lists 15 and 16 ignore MacNum. They report the forward codes of every box's channels under
    ' the fixed MAC '00-00-00-00-00-00', which Channels_GetMappedCodes also accepts.
    SQL.Append(" UNION ")

    'List 15: CHANNELS table - fwdbusy for Global Settings device
    Cmd = String.Format("SELECT '{0}' AS MacNum, fwdbusy AS MappedCode FROM CHANNELS WHERE (fwdbusy{1})", "00-00-00-00-00-00", ValueStr)
    SQL.Append(Cmd)

    SQL.Append(" UNION ")

    'List 16: CHANNELS table - fwdnoanswer for Global Settings
    Cmd = String.Format("SELECT '{0}' AS MacNum, fwdnoanswer AS MappedCode FROM CHANNELS WHERE (fwdnoanswer{1})", "00-00-00-00-00-00", ValueStr)
    SQL.Append(Cmd)

    SQL.Append(" UNION ")

    'List 17: RELAYGROUPMEMS table - DestCode for boxes whose device type has the required condition
    Cmd = "SELECT BOXES.MacNum, RELAYGROUPMEMS.DestCode AS MappedCode "
    Cmd &= "FROM BOXES, RELAYGROUPMEMS "
    Cmd &= "WHERE (EXISTS (SELECT CondType FROM DEVCONDS WHERE " & _
                     "(CondType=" & CInt(DeviceEnums.DevConditionTypes.ControlGroups) & ") AND (DEVCONDS.DevType=BOXES.DevType))) "
    SQL.Append(Cmd)

    'If we didn't specify a MAC, we want to now limit our submission to a specific SCANSTATE
    If String.IsNullOrWhiteSpace(MacNum) Then
      ' The ScanState filter applies only when no MAC is given. With a MAC, the BOXES.MacNum
      ' filter in Mac2Str is used instead.
      Cmd = String.Format("AND (BOXES.ScanState={0}) ", 4)
      SQL.Append(Cmd)
    End If

    Cmd = String.Format("AND (RELAYGROUPMEMS.DestCode{0}){1}", ValueStr, Mac2Str)
    SQL.Append(Cmd)

    ' The whole UNION is wrapped in parentheses so callers can use it as a subquery with an alias,
    ' as in "... AS MC".
    SQL.Append(")")

    'Return string
    Return SQL.ToString

  End Function

  ''' <summary>
  ''' Retrieves a selection of all valid codes from a given device
  ''' </summary>
  ''' <param name="MacNum">MAC to obtain used codes from.</param>
  ''' <param name="MappedCodes">Hash of used codes on MAC</param>
  ''' <returns>Boolean indicating success or failure reading the used codes</returns>
  Public Function Channels_GetMappedCodes(ByVal MacNum As String, ByRef MappedCodes As HashSet(Of String)) As Boolean

    Dim Cmd, MapCode As String
    Dim SuccessFlag As Boolean
    Dim DT As DataTable
    Dim MapCmd As String
    Dim MapRow As DataRow

    ' MappedCodes is replaced with a new set before anything can fail. On failure the caller gets
    ' an empty or partly filled set, never its old one.
    Try

      'Set our starting point
      SuccessFlag = True

      'Create our list
      MappedCodes = New HashSet(Of String)

      'Get the SQL command string
      MapCmd = Channels_GetCodeMapSQL(MacNum)

      'Create the full SQL statement
      Cmd = "SELECT MC.* FROM " & MapCmd & " AS MC WHERE (MC.MacNum='" & FixString(MacNum) & "') OR (MC.MacNum='00-00-00-00-00-00')"

      'Obtain the dataset
      DT = FillDataTable("MAPPEDCODES", Cmd)

      'Process the return
      Using DT
        For Each MapRow In DT.Rows
          ' Every list filters with "<> ''" or "='code'", and both exclude NULL in SQL, so
          ' MappedCode is never DBNull here. Duplicate codes from different rows are kept once by
          ' the HashSet.
          MapCode = MapRow.Item("MappedCode")
          MappedCodes.Add(MapCode)
        Next
      End Using

    Catch ex As Exception
      ' Rows added before the error stay in MappedCodes.
      SuccessFlag = False
      Trace.WriteLine(ex.ToString)
    End Try
    Return SuccessFlag
  End Function

#End Region

End Class
