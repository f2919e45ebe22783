' Copies a chosen set of settings from one input record onto a single row of the INPUTS table, and
' deletes INPUTS rows for a device. The copy routine first works out the destination device's
' abilities: whether it has serial cards, whether inputs can be detached, and its input style and
' config style. It then reads the one matching row, changes its columns in memory, and writes them
' back with a command builder only when something differs. After that it removes group selections
' and resynchronises lockdown, VOX and external supervisor data where the function, channel or
' syslog text changed. The two Inputs_Delete overloads remove rows by device alone, or by device,
' base index and an inclusive input range.
Imports System.Data.Common
Imports Nortavio.Common
Imports VoipDeviceInfo
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "INPUTS Table"

    ''' <summary>
    ''' Returns False when the inputs are invalid, the card or row cannot be found, the input type
    ''' is Unknown, a link rule fails, or a follow-up sync fails. It returns True when the row was
    ''' updated or nothing needed changing. The ByRef results are reset at entry: RecsChanged
    ''' reports any written change, LinkError a link rule that could not be forced, NewFunctionVal
    ''' the function written (-1 if none) and AnySkipped any requested item that could not be
    ''' applied. On an exception these results keep whatever values they had reached.
    ''' </summary>
    Public Function Inputs_CopySettings(InputRec As DataItems.dbInput, DestItem As DataSupport.CopyDestItem, FeatSet As FeatureSet,
                                        CopyItems As HashSet(Of DeviceEnums.ItemsToCopy), MustBeLinked As Boolean,
                                        ByRef RecsChanged As Boolean, ByRef LinkError As Boolean,
                                        ByRef NewFunctionVal As Integer, ByRef AnySkipped As Boolean) As Boolean
        Dim Item As String
        Dim OK As Boolean
        Dim AllItems As Boolean
        Dim MacNum As String
        Dim DevType As Integer
        Dim BaseIndex As Integer
        Dim InputNum As Integer
        Dim SerialNum As Integer
        Dim InputConfig As Integer
        Dim VersObj As Version
        Dim AllowValCheck As Boolean
        Dim InputFunc As Integer
        Dim cFunction As Integer
        Dim cChannel As Integer
        Dim cSyslogMsg As String
        ' Set only on serial-card devices. The serial-card checks below require it to be
        ' non-Nothing before any row is read, so the later supervised-card test can use it safely.
        Dim SupCard As VCSDevice.CardItem = Nothing
        Dim cInputConfig As DeviceEnums.InputStyles
        Dim clsConfig As DeviceEnums.InputConfigStyles
        Dim IsSerCard As Boolean
        Dim CanDetach As Boolean
        Dim CardType As Integer
        Dim InputType As Integer
        Dim OkForGrp As Boolean
        Dim SetFuncDefault As Boolean
        Dim HaveGrpSel As Boolean
        Dim GrpRecsChanged As Boolean
        Try
            ' Every ByRef result is reset before any check, so callers never see values left over
            ' from an earlier call, even when this call fails early.
            OK = True
            RecsChanged = False
            AnySkipped = False
            LinkError = False
            AllowValCheck = True
            AllItems = False
            HaveGrpSel = False
            SetFuncDefault = False
            NewFunctionVal = -1         'Don't change new function value
            MacNum = DestItem.MacNum
            DevType = DestItem.DevType
            BaseIndex = DestItem.BaseIndex
            InputNum = DestItem.ItemNum
            VersObj = DestItem.VersObj
            ' InputConfig and CardType come from the destination, not the source record, so the
            ' input type and card lookups below describe the target input.
            InputConfig = DestItem.InputConfig
            CardType = DestItem.CardType
            ' SerialNum starts as the raw item number but is replaced by the card port number on
            ' serial-card devices before it is used.
            SerialNum = DestItem.ItemNum
            IsSerCard = DEVINFO(DevType).HasSerialCards
            cInputConfig = DEVINFO(DevType).InputStyle
            ' The config style depends on both the feature set and the firmware version. It is
            ' passed to the DeviceInfo helpers that decide which fields a function may keep.
            clsConfig = DEVINFO(DevType).GetInputConfigStyle(FeatSet, VersObj)
            ' Detaching is checked only on serial-card devices. Every other device type treats
            ' inputs as fixed.
            If (IsSerCard) Then
                CanDetach = DEVINFO(DevType).CanDetachInputs.HasFeature(VersObj)
            Else
                CanDetach = False
            End If
            ' The caller's MustBeLinked is overridden from the device's abilities. Non-serial
            ' devices never run the linked path. Serial devices that cannot detach always do, so
            ' their inputs are forced back onto their own channel with the default function.
            If (Not IsSerCard) Then
                MustBeLinked = False                'Force false for non-serial card devices
            ElseIf (Not CanDetach) Then
                MustBeLinked = True                 'Force true for serial device firmware without CanDetach feature
            End If

            ' A missing source record or an empty copy list fails the call before the database is
            ' touched.
            If (InputRec Is Nothing) Then
                OK = False
            ElseIf (CopyItems Is Nothing) Then
                OK = False
            ElseIf (CopyItems.Count = 0) Then
                OK = False
            Else
                ' InputConfigFull makes every individual item check below pass.
                AllItems = CopyItems.Contains(DeviceEnums.ItemsToCopy.InputConfigFull)
            End If

            If (OK) Then
                ' Serial-card devices must have card info and a known card type. They must also
                ' map the input number to a port of zero or more, or the call fails.
                If (IsSerCard) Then
                    If (DEVINFO(DevType).CardInfo Is Nothing) Then
                        OK = False
                    Else
                        SupCard = DEVINFO(DevType).CardInfo.GetItem(CardType)    'Get card object
                        If (SupCard Is Nothing) Then
                            OK = False
                        Else                                                    'Make sure input exists on supervised card
                            SerialNum = VCSDevice.VCSCardInfo.GetCardPort(InputNum)         'Make sure this is a port number
                            If (SerialNum < 0) Then
                                OK = False                                                     'Unsupported input
                            Else
                                ' If the card does not have this port, AllowValCheck is cleared.
                                ' The whole read and update below is then skipped while OK stays
                                ' True, so the call succeeds without changing anything.
                                If (Not SupCard.HasInput(SerialNum)) Then
                                    AllowValCheck = False
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            If (OK And AllowValCheck) Then
                ' Selects the single row keyed by MAC, base index and input number. MacNum is
                ' passed through FixString before it is placed inside the quoted literal.
                Item = "SELECT * FROM INPUTS WHERE " &
                       "(MacNum='" & FixString(MacNum) & "') AND " &
                       "(BaseIndex=" & CStr(BaseIndex) & ") AND " &
                       "(InputNum=" & CStr(InputNum) & ")"
                Using DBTable As New DataTable("INPUTS")
                    Using DBDA As DbDataAdapter = GetDbDataAdapter(Item)
                        ' FillSchema loads the table's key information, which the command builder
                        ' needs later to produce the update command for this row.
                        DBDA.FillSchema(DBTable, SchemaType.Source)
                        DBDA.Fill(DBTable)
                        If (DBTable.Rows.Count = 0) Then
                            OK = False
                        Else
                            Dim DBRow As DataRow = DBTable.Rows(0)
                            ' The original function, channel and syslog text are kept so that the
                            ' follow-up sync can tell whether the function, the channel or the
                            ' syslog text changed.
                            cFunction = DBRow("function")
                            cChannel = DBRow("channel")
                            cSyslogMsg = DBRow("SyslogMsg")
                            ' An input type of Unknown fails the call after the row was read, so
                            ' nothing is written.
                            InputType = DeviceInfo.GetInputType(DevType, clsConfig, InputConfig, InputNum)
                            ' The functions a standard input of this type may use on this device
                            ' and feature set. The function copy and every later item copy are
                            ' checked against this list.
                            Dim AvailFunctions As List(Of Integer) =
                                DeviceInfo.GetStndInputFunctions(DevType, InputType, FeatSet)
                            If (InputType = DeviceEnums.InputTypes.Unknown) Then
                                OK = False
                            Else
                                ' Linked inputs must have AutoLink on and must use their own input
                                ' number as the channel. When the firmware can detach, a row that
                                ' breaks either rule is refused with LinkError. Otherwise the row
                                ' is corrected in place. For example, input 3 on channel 5 becomes
                                ' channel 3.
                                If (MustBeLinked) Then
                                    If (OK AndAlso (Not DBRow("AutoLink"))) Then
                                        If (CanDetach) Then
                                            OK = False
                                            LinkError = True
                                        Else
                                            DBRow("AutoLink") = True
                                            RecsChanged = True
                                        End If
                                    End If
                                    If (OK AndAlso (DBRow("channel") <> InputNum)) Then
                                        If (CanDetach) Then
                                            OK = False
                                            LinkError = True
                                        Else
                                            DBRow("channel") = InputNum
                                            RecsChanged = True
                                        End If
                                    End If
                                    ' On the linked path a Normal input is also put back to the
                                    ' device's default function. NewFunctionVal and SetFuncDefault
                                    ' are set so that the function-specific values below are
                                    ' copied for it.
                                    If (OK AndAlso (InputType = DeviceEnums.InputTypes.Normal) AndAlso (DBRow("function") <> DEVINFO(DevType).InputFuncDefault)) Then
                                        DBRow("function") = DEVINFO(DevType).InputFuncDefault
                                        NewFunctionVal = DEVINFO(DevType).InputFuncDefault
                                        SetFuncDefault = True
                                        RecsChanged = True
                                    End If
                                End If
                                If (OK) Then
                                    ' The source function is copied only when the input is not
                                    ' linked. A linked input keeps the default function chosen
                                    ' above.
                                    If (Not MustBeLinked) Then
                                        If (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputFunction)) Then
                                            InputFunc = InputRec.InputFunction
                                            ' Nothing happens when the function already matches.
                                            ' The dependent fields are then left alone, and
                                            ' SetFuncDefault stays False unless the linked path
                                            ' set it.
                                            If (DBRow("function") <> InputFunc) Then
                                                ' Emergency and other non-Normal inputs never take a
                                                ' new function. A differing source function only
                                                ' marks the item as skipped.
                                                If (InputType <> DeviceEnums.InputTypes.Normal) Then
                                                    AnySkipped = True
                                                Else
                                                    OkForGrp = True
                                                    If (Not AvailFunctions.Contains(InputFunc)) Then
                                                        OkForGrp = False
                                                        AnySkipped = True
                                                    Else
                                                        ' Even a function in the available list can depend
                                                        ' on a firmware feature or on SynApps being enabled
                                                        ' for this device. If that check fails, the function
                                                        ' is refused and counted as skipped.
                                                        Select Case InputFunc
                                                            Case 9      'PUSH TO PAGE
                                                                If (Not DEVINFO(DevType).InputPushToPage.HasFeature(VersObj)) Then
                                                                    OkForGrp = False
                                                                    AnySkipped = True
                                                                End If
                                                            Case 12     'Select Speaker Group
                                                                If (Not DEVINFO(DevType).InputGroupSelect.HasFeature(VersObj)) Then
                                                                    OkForGrp = False
                                                                    AnySkipped = True
                                                                End If
                                                            Case 19     'SynApps
                                                                If (Not SynAppsMain_IsEnabled(MacNum)) Then
                                                                    OkForGrp = False
                                                                    AnySkipped = True
                                                                End If
                                                        End Select
                                                    End If
                                                    ' When every setting is copied, a function the
                                                    ' destination cannot use is replaced by NotActive
                                                    ' rather than skipped. For example, copying Push To
                                                    ' Page onto firmware without that feature writes
                                                    ' NotActive and still sets AnySkipped.
                                                    If (Not OkForGrp) And (AllItems) Then
                                                        OkForGrp = True
                                                        InputFunc = DeviceEnums.InputFuncsStnd.NotActive
                                                    End If
                                                    If (OkForGrp) Then
                                                        ' Once the new function is written, the fields below
                                                        ' that the new function does not use are reset to
                                                        ' empty, zero, False or Normal. Values from the old
                                                        ' function therefore cannot linger.
                                                        DBRow("function") = InputFunc
                                                        NewFunctionVal = InputFunc
                                                        SetFuncDefault = True
                                                        RecsChanged = True
                                                        ' Any written function other than GroupSelect marks
                                                        ' the input for removal from group selections after
                                                        ' the row is saved.
                                                        If (InputFunc <> DeviceEnums.InputFuncsStnd.GroupSelect) Then HaveGrpSel = True
                                                        If (InputFunc <> DeviceEnums.InputFuncsStnd.ExtSupervision) Then
                                                            DBRow("DestCode") = ""
                                                            DBRow("SyslogMsg") = ""     'Clear supervisor msg val
                                                        End If
                                                        If (Not DeviceInfo.InputFuncAllowsAutoDest(clsConfig, InputFunc)) Then
                                                            DBRow("ValAuto") = ""
                                                            DBRow("ValSec") = ""
                                                            DBRow("SIPAuto") = ""
                                                            DBRow("SIPSec") = ""
                                                        End If
                                                        If (Not DeviceInfo.InputFuncAllowsSIPFwdRequest(clsConfig, InputFunc)) Then DBRow("SIPFwdRequest") = ""
                                                        If (Not DeviceInfo.InputFuncAllowsValidityDelay(InputFunc)) Then DBRow("ValidityDelay") = 0
                                                        If (Not DeviceInfo.InputFuncAllowsIgnoreBoot(InputFunc)) Then DBRow("IgnoreBoot") = False
                                                        If (InputFunc <> DeviceEnums.InputFuncsStnd.DoNotDisturb) Then
                                                            DBRow("DNDPriority") = 0
                                                            DBRow("DNDDuration") = 0
                                                            DBRow("DNDNotify") = 0
                                                        End If
                                                        If (InputFunc <> DeviceEnums.InputFuncsStnd.SiteManager) Then
                                                            DBRow("SMAddress") = ""
                                                            DBRow("SMToken") = ""
                                                            DBRow("SMPlaylist") = ""
                                                            DBRow("SMProtocol") = 0
                                                            DBRow("SMValidate") = False
                                                        End If
                                                        If (InputFunc <> DeviceEnums.InputFuncsStnd.Strobe) Then
                                                            DBRow("StrobeDuration") = 0
                                                            DBRow("AllowCancel") = False
                                                        End If
                                                        If (Not DeviceInfo.InputFuncAllowsStrobeGroup(InputFunc)) Then DBRow("StrobeGroup") = ""
                                                        ' Without an Activate On option, the activation type
                                                        ' falls back to Normal.
                                                        If (Not DeviceInfo.InputFuncAllowsActivateOn(InputFunc)) Then DBRow("type") = DeviceEnums.InputTypes.Normal
                                                        ' Serial-card and non-serial devices may allow
                                                        ' access levels and auto answer for different
                                                        ' functions, so IsSerCard is passed to these checks.
                                                        If (Not DeviceInfo.InputFuncAllowsAccessLevel(IsSerCard, InputFunc)) Then
                                                            DBRow("AccessLevel") = DeviceEnums.AccessLevels.Normal
                                                            DBRow("AccessNight") = DeviceEnums.AccessLevels.Normal
                                                        End If
                                                        If (Not DeviceInfo.InputFuncAllowsAutoAnsVoiceAnn(IsSerCard, InputFunc)) Then
                                                            DBRow("AutoAnswer") = True
                                                            DBRow("VoiceAnnounce") = False
                                                        End If
                                                        If (Not DeviceInfo.InputFuncAllowsSupervise(InputFunc)) Then DBRow("Supervised") = False
                                                        ' On serial cards a function that cannot use a
                                                        ' channel has its channel set to its own input
                                                        ' number.
                                                        If (IsSerCard AndAlso (Not DeviceInfo.InputFuncAllowsChannel(InputFunc))) Then
                                                            DBRow("Channel") = InputNum                 'Set channel responsibility to self
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' All later item copies are judged by the function now in the
                                    ' row. That function may be the copied one, the linked
                                    ' default, or the unchanged original.
                                    InputFunc = DBRow("function")
                                    ' If the row's function is not available on this device, every
                                    ' remaining item is skipped and only AnySkipped is set. Any
                                    ' change made so far is still saved below.
                                    If (Not AvailFunctions.Contains(InputFunc)) Then
                                        AnySkipped = True
                                    Else
                                        ' The channel is copied only on serial cards that are not
                                        ' linked, and only when the function uses a channel.
                                        If (IsSerCard And (Not MustBeLinked)) Then
                                            If (DeviceInfo.InputFuncAllowsChannel(InputFunc)) Then
                                                If (AllItems OrElse CopyItems.Contains(DeviceEnums.ItemsToCopy.InputChannel)) Then
                                                    If (DBRow("channel") <> InputRec.Channel) Then
                                                        DBRow("channel") = InputRec.Channel
                                                        RecsChanged = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                        ' Auto and secondary dial values apply only to Normal and
                                        ' Emergency inputs whose function allows auto
                                        ' destinations.
                                        If ((InputType = DeviceEnums.InputTypes.Normal) Or (InputType = DeviceEnums.InputTypes.Emergency)) AndAlso
                                           (DeviceInfo.InputFuncAllowsAutoDest(clsConfig, InputFunc)) Then
                                            If (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputValAuto)) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputValSec)) Then
                                                Dim DialChannel As Integer = DBRow("channel")
                                                'Grab current values
                                                Dim cValAuto As String = DBRow("ValAuto")
                                                Dim cValSec As String = DBRow("ValSec")
                                                Dim newValAuto As String = cValAuto
                                                Dim newValSec As String = cValSec
                                                ' A source value that matches the channel's own dial
                                                ' code, compared without regard to case, is stored
                                                ' as empty. For example, with dial code 100 and a
                                                ' source ValAuto of 100, the auto value is written
                                                ' as an empty string.
                                                Dim DialCode As String = Channels_GetDialCode(MacNum, DialChannel)
                                                If (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputValAuto)) Then     'Check Val Auto
                                                    If (StrComp(DialCode, InputRec.ValAuto, CompareMethod.Text) = 0) Then
                                                        newValAuto = ""
                                                    Else
                                                        newValAuto = InputRec.ValAuto
                                                    End If
                                                End If
                                                If (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputValSec)) Then     'Check Val Sec
                                                    If (StrComp(DialCode, InputRec.ValSec, CompareMethod.Text) = 0) Then
                                                        newValSec = ""
                                                    Else
                                                        newValSec = InputRec.ValSec
                                                    End If
                                                End If
                                                ' A secondary value equal to the auto value is
                                                ' cleared. For example, auto 200 with secondary 200
                                                ' leaves the secondary empty. This also applies when
                                                ' only one of the two items was copied.
                                                If (StrComp(newValAuto, newValSec, CompareMethod.Text) = 0) Then newValSec = ""
                                                If (newValAuto <> cValAuto) Then
                                                    DBRow("ValAuto") = newValAuto
                                                    RecsChanged = True
                                                End If
                                                If (newValSec <> cValSec) Then
                                                    DBRow("ValSec") = newValSec
                                                    RecsChanged = True
                                                End If
                                            End If
                                            If (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputSIPAuto)) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputSIPSec)) Then
                                                ' The SIP auto and secondary values need the SIP
                                                ' settings feature. Unlike the dial values, they are
                                                ' taken from the source as they are, with no dial
                                                ' code comparison.
                                                If (DEVINFO(DevType).SIPSettings.HasFeature(VersObj)) Then
                                                    'Grab current values
                                                    Dim cValAuto As String = DBRow("SIPAuto")
                                                    Dim cValSec As String = DBRow("SIPSec")
                                                    Dim newValAuto As String = cValAuto
                                                    Dim newValSec As String = cValSec
                                                    If (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputSIPAuto)) Then     'Check Val Auto
                                                        newValAuto = InputRec.SIPAuto
                                                    End If
                                                    If (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputSIPSec)) Then     'Check Val Sec
                                                        newValSec = InputRec.SIPSec
                                                    End If
                                                    If (StrComp(newValAuto, newValSec, CompareMethod.Text) = 0) Then newValSec = ""
                                                    If (newValAuto <> cValAuto) Then
                                                        DBRow("SIPAuto") = newValAuto
                                                        RecsChanged = True
                                                    End If
                                                    If (newValSec <> cValSec) Then
                                                        DBRow("SIPSec") = newValSec
                                                        RecsChanged = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If (InputType = DeviceEnums.InputTypes.Normal) OrElse (InputType = DeviceEnums.InputTypes.Emergency) Then
                                            If (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputSIPFwdRequest)) Then       'SIPFwdRequest
                                                ' SIP forward request is copied only when both SIP
                                                ' features exist for this version and feature set
                                                ' and the function allows it.
                                                If (DEVINFO(DevType).SIPSettings.HasFeature(VersObj)) AndAlso
                                                   (DEVINFO(DevType).Inputs_SIPFwdRequest.HasFeature(FeatSet, VersObj)) AndAlso
                                                   (DeviceInfo.InputFuncAllowsSIPFwdRequest(clsConfig, InputFunc)) AndAlso
                                                   (DBRow("SIPFwdRequest") <> InputRec.SIPFwdRequest) Then
                                                    DBRow("SIPFwdRequest") = InputRec.SIPFwdRequest
                                                    RecsChanged = True
                                                End If
                                            End If
                                        End If
                                        If (InputType = DeviceEnums.InputTypes.Normal) OrElse (InputType = DeviceEnums.InputTypes.Emergency) Then
                                            If (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputIgnoreBoot)) Then       'IgnoreBoot
                                                ' Ignore boot and validity delay each need their
                                                ' feature on the destination and a function that
                                                ' allows them, on Normal and Emergency inputs only.
                                                If (DEVINFO(DevType).Inputs_IgnoreBoot.HasFeature(FeatSet, VersObj)) AndAlso (DeviceInfo.InputFuncAllowsIgnoreBoot(InputFunc)) AndAlso
                                                   (DBRow("IgnoreBoot") <> InputRec.IgnoreBoot) Then
                                                    DBRow("IgnoreBoot") = InputRec.IgnoreBoot
                                                    RecsChanged = True
                                                End If
                                            End If
                                        End If
                                        If (InputType = DeviceEnums.InputTypes.Normal) OrElse (InputType = DeviceEnums.InputTypes.Emergency) Then
                                            If (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputValidityDelay)) Then       'ValidityDelay
                                                If (DEVINFO(DevType).Inputs_ValidityDelay.HasFeature(FeatSet, VersObj)) AndAlso (DeviceInfo.InputFuncAllowsValidityDelay(InputFunc)) AndAlso
                                                   (DBRow("ValidityDelay") <> InputRec.ValidityDelay) Then
                                                    DBRow("ValidityDelay") = InputRec.ValidityDelay
                                                    RecsChanged = True
                                                End If
                                            End If
                                        End If
                                        ' Items from here on apply only to Normal inputs.
                                        ' Emergency and other input types keep their current
                                        ' values.
                                        If (InputType = DeviceEnums.InputTypes.Normal) Then
                                            If (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputDestCode)) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputSyslog)) Then
                                                ' DestCode and SyslogMsg are only copied while the
                                                ' resulting function is ExtSupervision. Any other
                                                ' function clears them above.
                                                If (InputFunc = DeviceEnums.InputFuncsStnd.ExtSupervision) Then      'Ext Supervisor
                                                    If (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputDestCode)) Then       'Add Dest Code
                                                        If (DBRow("DestCode") <> InputRec.DestCode) Then
                                                            DBRow("DestCode") = InputRec.DestCode
                                                            RecsChanged = True
                                                        End If
                                                    End If
                                                    If (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputSyslog)) Then       'Add Syslog Message
                                                        If (DBRow("SyslogMsg") <> InputRec.SyslogMsg) Then
                                                            DBRow("SyslogMsg") = InputRec.SyslogMsg
                                                            RecsChanged = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If (InputType = DeviceEnums.InputTypes.Normal) Then
                                            If (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputActiveOn)) Then    'ActivateOn
                                                ' The activation type is copied only for functions
                                                ' that offer an Activate On option. Other functions
                                                ' were already set to Normal when the function
                                                ' changed.
                                                If (DeviceInfo.InputFuncAllowsActivateOn(InputFunc)) Then
                                                    If (DBRow("type") <> InputRec.InputType) Then
                                                        DBRow("type") = InputRec.InputType
                                                        RecsChanged = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If (InputType = DeviceEnums.InputTypes.Normal) Then
                                            If (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputAccessLevels)) Then    'Access Levels
                                                ' Day and night access levels are copied together.
                                                ' Each is compared on its own, so only a value that
                                                ' differs marks the row as changed.
                                                If (DeviceInfo.InputFuncAllowsAccessLevel(IsSerCard, InputFunc)) Then
                                                    If (DBRow("AccessLevel") <> InputRec.AccessLevel) Then
                                                        DBRow("AccessLevel") = InputRec.AccessLevel
                                                        RecsChanged = True
                                                    End If
                                                    If (DBRow("AccessNight") <> InputRec.AccessNight) Then
                                                        DBRow("AccessNight") = InputRec.AccessNight
                                                        RecsChanged = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If (InputType = DeviceEnums.InputTypes.Normal) Then
                                            If (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.AutoAnsVoiceAnn)) Then 'AutoAnswer and Voice Announcement
                                                ' Auto answer and voice announce are copied as a
                                                ' pair whenever the function allows them on this
                                                ' kind of device.
                                                If (DeviceInfo.InputFuncAllowsAutoAnsVoiceAnn(IsSerCard, InputFunc)) Then
                                                    If (DBRow("AutoAnswer") <> InputRec.AutoAnswer) Then
                                                        DBRow("AutoAnswer") = InputRec.AutoAnswer
                                                        RecsChanged = True
                                                    End If
                                                    If (DBRow("VoiceAnnounce") <> InputRec.VoiceAnnounce) Then
                                                        DBRow("VoiceAnnounce") = InputRec.VoiceAnnounce
                                                        RecsChanged = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If (InputType = DeviceEnums.InputTypes.Normal) Then
                                            If (IsSerCard) Then
                                                If (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputSuperLocal)) Then 'Supervised
                                                    ' Local supervision is copied only for functions
                                                    ' that allow it, and only when the destination card
                                                    ' itself is supervised.
                                                    If (DeviceInfo.InputFuncAllowsSupervise(InputFunc)) AndAlso (SupCard.IsSupervised) Then
                                                        If (DBRow("Supervised") <> InputRec.Supervised) Then
                                                            DBRow("Supervised") = InputRec.Supervised
                                                            RecsChanged = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If (InputType = DeviceEnums.InputTypes.Normal) Then
                                            If (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputStrobeGroup)) Then       'StrobeGroup
                                                If (DeviceInfo.InputFuncAllowsStrobeGroup(InputFunc)) AndAlso (DBRow("StrobeGroup") <> InputRec.StrobeGroup) Then
                                                    DBRow("StrobeGroup") = InputRec.StrobeGroup
                                                    RecsChanged = True
                                                End If
                                            End If
                                        End If
                                        ' Strobe duration and cancel are copied only while the
                                        ' row's function is Strobe. A function just written sets
                                        ' SetFuncDefault, which forces them across even when they
                                        ' were not requested. The strobe, do-not-disturb and
                                        ' stream groups below all follow this rule.
                                        If (InputType = DeviceEnums.InputTypes.Normal) AndAlso (InputFunc = DeviceEnums.InputFuncsStnd.Strobe) Then
                                            If (SetFuncDefault) OrElse (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputStrobeDuration)) Then       'StrobeDuration
                                                If (DBRow("StrobeDuration") <> InputRec.StrobeDuration) Then
                                                    DBRow("StrobeDuration") = InputRec.StrobeDuration
                                                    RecsChanged = True
                                                End If
                                            End If
                                            If (SetFuncDefault) OrElse (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputStrobeCancel)) Then       'AllowCancel
                                                If (DBRow("AllowCancel") <> InputRec.AllowCancel) Then
                                                    DBRow("AllowCancel") = InputRec.AllowCancel
                                                    RecsChanged = True
                                                End If
                                            End If
                                        End If
                                        ' The DND priority, duration and notify values are
                                        ' compared and copied one by one, so only differing values
                                        ' are written.
                                        If (InputType = DeviceEnums.InputTypes.Normal) AndAlso (InputFunc = DeviceEnums.InputFuncsStnd.DoNotDisturb) Then
                                            If (SetFuncDefault) OrElse (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputDNDPriority)) Then       'DNDPriority
                                                If (DBRow("DNDPriority") <> InputRec.DNDPriority) Then
                                                    DBRow("DNDPriority") = InputRec.DNDPriority
                                                    RecsChanged = True
                                                End If
                                            End If
                                            If (SetFuncDefault) OrElse (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputDNDDuration)) Then       'DNDDuration
                                                If (DBRow("DNDDuration") <> InputRec.DNDDuration) Then
                                                    DBRow("DNDDuration") = InputRec.DNDDuration
                                                    RecsChanged = True
                                                End If
                                            End If
                                            If (SetFuncDefault) OrElse (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputDNDNotify)) Then       'DNDNotify
                                                If (DBRow("DNDNotify") <> InputRec.DNDNotify) Then
                                                    DBRow("DNDNotify") = InputRec.DNDNotify
                                                    RecsChanged = True
                                                End If
                                            End If
                                        End If
                                        If (InputType = DeviceEnums.InputTypes.Normal) AndAlso (InputFunc = DeviceEnums.InputFuncsStnd.SiteManager) Then
                                            If (SetFuncDefault) OrElse (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputSMAddress)) Then       'StreamAddress
                                                ' The stream address, playlist and token are
                                                ' compared with a binary, case-sensitive comparison,
                                                ' so a change of letter case alone is copied.
                                                If (StrComp(DBRow("SMAddress"), InputRec.SMAddress, CompareMethod.Binary) <> 0) Then
                                                    DBRow("SMAddress") = InputRec.SMAddress
                                                    RecsChanged = True
                                                End If
                                            End If
                                            If (SetFuncDefault) OrElse (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputSMPlaylist)) Then       'StreamPlaylist
                                                If (StrComp(DBRow("SMPlaylist"), InputRec.SMPlaylist, CompareMethod.Binary) <> 0) Then
                                                    DBRow("SMPlaylist") = InputRec.SMPlaylist
                                                    RecsChanged = True
                                                End If
                                            End If
                                            If (SetFuncDefault) OrElse (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputSMToken)) Then       'StreamToken
                                                If (StrComp(DBRow("SMToken"), InputRec.SMToken, CompareMethod.Binary) <> 0) Then
                                                    DBRow("SMToken") = InputRec.SMToken
                                                    RecsChanged = True
                                                End If
                                            End If
                                            ' Stream protocol and validation share one copy item
                                            ' and are copied together.
                                            If (SetFuncDefault) OrElse (AllItems) OrElse (CopyItems.Contains(DeviceEnums.ItemsToCopy.InputSMProtocol)) Then     'StreamSettings
                                                If (DBRow("SMProtocol") <> InputRec.SMProtocol) Then
                                                    DBRow("SMProtocol") = InputRec.SMProtocol
                                                    RecsChanged = True
                                                End If
                                                If (DBRow("SMValidate") <> InputRec.SMValidate) Then
                                                    DBRow("SMValidate") = InputRec.SMValidate
                                                    RecsChanged = True
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' The update command is built from the selected row and schema
                                    ' and is sent only when a column changed. Both the in-memory
                                    ' changes and the group and sync steps below rely on this same
                                    ' RecsChanged flag.
                                    If (RecsChanged) Then
                                        'UPDATE RECORD(S)
                                        Using DBCB As DbCommandBuilder = GetDbCommandBuilder(DBDA)
                                            DBDA.UpdateCommand = DBCB.GetUpdateCommand
                                            PerformUpdate(DBDA, DBTable)
                                        End Using

                                    End If
                                    If (HaveGrpSel) Then    'Remove group selection of input
                                        ' Group selections are removed after the row is saved. A
                                        ' failure here makes the call return False even though the
                                        ' row was already updated, and removed group records also
                                        ' count as changes.
                                        If (Not GroupSelect_DeleteInput(MacNum, BaseIndex, InputNum, GrpRecsChanged)) Then
                                            OK = False
                                        ElseIf (GrpRecsChanged) Then
                                            RecsChanged = True
                                        End If

                                    End If
                                    If (OK) And (RecsChanged) Then

                                        ' The new values are read back from the row and compared
                                        ' with the originals captured before any change to decide
                                        ' which resyncs are needed.
                                        InputFunc = DBRow("function")
                                        Dim inChannel As Integer = DBRow("channel")
                                        Dim tgt_MsgVal As String = DBRow("SyslogMsg")
                                        'Force SyncVar call for SUPERVISOR CHANNEL SYNCHRONIZATION
                                        If (cFunction <> InputFunc) Or (cChannel <> inChannel) Then
                                            ' With unified switches, turning an input into Audio
                                            ' On/Off on a device with channel VOX, under a config
                                            ' that enforces the toggle, switches VOX off for the
                                            ' input's channel.
                                            If (cInputConfig = DeviceEnums.InputStyles.UnifiedSwitches) AndAlso (InputFunc = DeviceEnums.InputFuncsStnd.AudioOnOff) AndAlso
                                           (DEVINFO(DevType).HasChannelVOX) AndAlso (DeviceInfo.EnforceVoxAudioToggle(clsConfig)) Then
                                                If (Not Channels_SetVOX(MacNum, inChannel, False)) Then OK = False 'Set VOX off for channel
                                            End If
                                            ' Lockdown and external supervisor syncs are skipped
                                            ' when every setting is copied. Otherwise the old or
                                            ' new function is checked for Lockdown or
                                            ' ExtSupervision.
                                            If (Not AllItems) Then
                                                If (InputFunc = DeviceEnums.InputFuncsStnd.Lockdown) Or (cFunction = DeviceEnums.InputFuncsStnd.Lockdown) Then
                                                    ' When the channel is unchanged and zero or more,
                                                    ' only that channel is resynchronised. Otherwise the
                                                    ' whole device is resynchronised, because the old
                                                    ' and new channels both need updating.
                                                    If (inChannel = cChannel) And (inChannel >= 0) Then
                                                        If (Not Lockdown_Synchronize(MacNum, inChannel)) Then OK = False
                                                    Else
                                                        If (Not Lockdown_Synchronize(MacNum)) Then OK = False
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If (Not AllItems) Then
                                            ' A change of syslog text alone also triggers the
                                            ' external supervisor resync, as long as the old or
                                            ' new function is ExtSupervision.
                                            If (cFunction <> InputFunc) Or (inChannel <> cChannel) Or (StrComp(cSyslogMsg, tgt_MsgVal) <> 0) Then
                                                If (InputFunc = DeviceEnums.InputFuncsStnd.ExtSupervision) Or (cFunction = DeviceEnums.InputFuncsStnd.ExtSupervision) Then
                                                    If (Not ExtSuperList_Synchronize(MacNum, BaseIndex, InputNum)) Then
                                                        OK = False
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End Using
                End Using
            End If

            ' OK is True here also when the card lacks the input and the row was never read.
            Return OK

        Catch ex As Exception
            ' Any exception, including a database or conversion failure, is traced and turned into
            ' a False result instead of being thrown to the caller.
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes every INPUTS row for the device whatever its base index. RecsChanged is set only
    ''' when PerformCommand returns a count above zero. A successful delete of no rows still returns
    ''' True.
    ''' </summary>
    Public Function Inputs_Delete(MacNum As String, ByRef RecsChanged As Boolean) As Boolean

        Try

            RecsChanged = False

            'Build command string
            Dim Item As String = "DELETE FROM INPUTS WHERE (MacNum='" & FixString(MacNum) & "')"

            If (PerformCommand(Item) > 0) Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes the rows whose input number lies between MinInput and MaxInput, both ends included.
    ''' For example, 1 and 8 remove inputs 1 through 8. When MinInput is above MaxInput no row
    ''' matches. The command's result is ignored, so True is returned however many rows go.
    ''' </summary>
    Public Function Inputs_Delete(MacNum As String, BaseIndex As Integer, MinInput As Integer, MaxInput As Integer) As Boolean

        Try

            'Build command string
            Dim Item As String = "DELETE FROM INPUTS WHERE " &
                "(MacNum='" & FixString(MacNum) & "') AND " &
                "(BaseIndex=" & CStr(BaseIndex) & ") AND " &
                "(InputNum >= " & CStr(MinInput) & ") AND " &
                "(InputNum <= " & CStr(MaxInput) & ")"

            PerformCommand(Item)

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

#End Region


End Class
