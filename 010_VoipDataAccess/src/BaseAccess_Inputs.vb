' Keeps the INPUTS rows of one device, keyed by MacNum, in line with that device's input
' configuration. Four methods run a single UPDATE each to reset or set fields, and each one's
' WHERE clause also requires that at least one field differs from its target value, so the
' returned change flag reports only real edits. The sync method reads the box record, then either
' the properties record or the input-channel records, to learn each base index's configuration. It
' loads the matching INPUTS rows into one DataTable, deletes rows past the input count, adds
' missing rows and normalizes fields that the stored function or the device features no longer
' support. It writes everything back in one adapter update and then prunes unused group
' selections. Every method turns an exception into a trace line and a False result.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports System.Text
Imports VB = Microsoft.VisualBasic
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
    Inherits AccessHost

    ''' <summary>
    ''' Sets the default field values for Inputs based on their assigned standard functions
    ''' </summary>
    ''' <param name="ForFunction">Optional. If >= 0, only reset inputs having a function = this value</param>
    ''' <param name="ForChannel">Optional. If >= 0, only reset inputs having a channel = this value</param>
    Public Function Inputs_ResetStndVals(ByVal MacNum As String, ByVal InputFuncDefault As Integer, _
                                         ByVal ForFunction As Integer, _
                                         ByVal ForChannel As Integer, _
                                         ByRef RecsChanged As Boolean) As Boolean
        ' Any failure in building or running the statement is caught below, so callers only see
        ' False and never the exception.
        Try
            ' Cleared before anything else, so a failed call reports no changed records.
            RecsChanged = False

            ' Every field in the SET list is also tested in the WHERE clause against the same
            ' default, so rows already at defaults are skipped and the affected-row count reflects
            ' actual resets. For example, an input whose only non-default value is DNDDuration=5
            ' matches through (DNDDuration <> 0). Columns such as channel, Led, ToolFlag,
            ' AccessLevel and LockMsg are not in either list and keep their values.
            Dim Query As String = "UPDATE INPUTS SET " & _
                                  "[type]=" & CInt(InputTypes.Normal) & _
                                  ", " & _
                                  "[function]=" & InputFuncDefault & _
                                  ", " & _
                                  "ValidityDelay=" & 0 & _
                                  ", " & _
                                  "DestCode=''" & _
                                  ", " & _
                                  "SyslogMsg=''" & _
                                  ", " & _
                                  "ValAuto=''" & _
                                  ", " & _
                                  "ValSec=''" & _
                                  ", " & _
                                  "SIPAuto=''" & _
                                  ", " & _
                                  "SIPSec=''" & _
                                  ", " & _
                                  "SIPFwdRequest=''" & _
                                  ", " & _
                                  "StrobeGroup=''" & _
                                  ", " & _
                                  "StrobeDuration=0" & _
                                  ", " & _
                                  "AllowCancel=" & FixBool(False) & _
                                  ", " & _
                                  "IgnoreBoot=" & FixBool(False) & _
                                  ", " & _
                                  "DNDPriority=0" & _
                                  ", " & _
                                  "DNDDuration=0" & _
                                  ", " & _
                                  "DNDNotify=0" & _
                                  ", " & _
                                  "SMAddress=''" & _
                                  ", " & _
                                  "SMToken=''" & _
                                  ", " & _
                                  "SMPlaylist=''" & _
                                  ", " & _
                                  "SMProtocol=0" & _
                                  ", " & _
                                  "SMValidate=" & FixBool(False) & _
                                  " " & _
                                  "WHERE " & _
                                  "(MacNum='" & FixString(MacNum) & "') " & _
                                  "AND " & _
                                  "((" & _
                                  "[type] <> " & CInt(InputTypes.Normal) & _
                                  ") " & _
                                  "OR " & _
                                  "([function] <> " & _
                                  InputFuncDefault & ") " & _
                                  "OR " & _
                                  "(ValidityDelay <> " & _
                                  0 & ") " & _
                                  "OR " & _
                                  "(DestCode <> '') " & _
                                  "OR " & _
                                  "(SyslogMsg <> '') " & _
                                  "OR " & _
                                  "(ValAuto <> '') " & _
                                  "OR " & _
                                  "(ValSec <> '') " & _
                                  "OR " & _
                                  "(SIPAuto <> '') " & _
                                  "OR " & _
                                  "(SIPSec <> '') " & _
                                  "OR " & _
                                  "(SIPFwdRequest <> '') " & _
                                  "OR " & _
                                  "(StrobeGroup <> '') " & _
                                  "OR " & _
                                  "(StrobeDuration <> 0) " & _
                                  "OR " & BoolCond("AllowCancel", True) & _
                                  " OR " & BoolCond("IgnoreBoot", True) & _
                                  " OR " & _
                                  "(DNDPriority <> 0) " & _
                                  "OR " & _
                                  "(DNDDuration <> 0) " & _
                                  "OR " & _
                                  "(DNDNotify <> 0) " & _
                                  "OR " & _
                                  "(SMAddress <> '') " & _
                                  "OR " & _
                                  "(SMToken <> '') " & _
                                  "OR " & _
                                  "(SMPlaylist <> '') " & _
                                  "OR " & _
                                  "(SMProtocol <> 0) " & _
                                  "OR " & BoolCond("SMValidate", True) & _
                                  ")"

            ' A negative value disables each filter. For example, ForFunction=-1 with ForChannel=2
            ' resets every non-default input on channel 2. The function filter is matched against
            ' the value stored before the update, because the WHERE clause sees the rows as they
            ' are.
            If (ForFunction >= 0) Then
                Query &= " AND ([function]=" & ForFunction & ")"
            End If
            If (ForChannel >= 0) Then
                Query &= " AND (channel=" & ForChannel & ")"
            End If

            ' A result above zero from PerformCommand is taken to mean that rows were changed.
            If (Me.PerformCommand(Query) > 0) Then RecsChanged = True
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Clears the strobe timer fields, StrobeDuration and AllowCancel, on every input of the device
    ''' whose function is not Strobe. Strobe inputs keep their timer settings. Only rows where one
    ''' of the two fields is non-default are touched, so RecsChanged is set only when something
    ''' actually changes.
    ''' </summary>
    Public Function Inputs_ResetStrobeTimerVals(ByVal MacNum As String, _
                                                ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False

            Dim Query As String = "UPDATE INPUTS SET " & _
                                  "StrobeDuration=0" & _
                                  ", " & _
                                  "AllowCancel=" & FixBool(False) & _
                                  " " & _
                                  "WHERE " & _
                                  "(MacNum='" & FixString(MacNum) & "') " & _
                                  "AND " & _
                                  "([function] <> " & InputFuncsStnd.Strobe & ") AND (" & _
                                  "" & "(StrobeDuration <> 0)" & "" & _
                                  " OR " & BoolCond("AllowCancel", True) & ")"
            ' A result above zero is treated as rows changed, as in the other update methods.
            If (Me.PerformCommand(Query) > 0) Then RecsChanged = True
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies one IgnoreBoot value to every input of the device, whatever its function. The WHERE
    ''' clause applies BoolCond to the opposite value, in the same way the reset queries use it for
    ''' "currently True", so rows already holding the requested value are left alone and do not set
    ''' RecsChanged.
    ''' </summary>
    Public Function Inputs_SetIgnoreBoot(ByVal MacNum As String, _
                                                  ByVal IgnoreBoot As Boolean, _
                                                  ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False

            Dim Query As String = "UPDATE INPUTS SET " & _
                                  "IgnoreBoot=" & FixBool(IgnoreBoot) & _
                                  " " & _
                                  "WHERE (MacNum='" & FixString(MacNum) & "') AND " & _
                                  "" & BoolCond("IgnoreBoot", Not IgnoreBoot)
            If (Me.PerformCommand(Query) > 0) Then RecsChanged = True
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes one ValidityDelay to every input of the device, with no check of function or feature
    ''' support. Rows already holding the value are excluded, so a call with 3 on a device whose
    ''' inputs all have 3 returns True with RecsChanged False.
    ''' </summary>
    Public Function Inputs_SetValidityDelay(ByVal MacNum As String, _
                                ByVal ValidityDelay As Integer, _
                                ByRef RecsChanged As Boolean) As Boolean
        Try
            RecsChanged = False

            Dim Query As String = "UPDATE INPUTS SET ValidityDelay=" & ValidityDelay & _
                                  " WHERE (MacNum='" & FixString(MacNum) & "') AND (ValidityDelay <> " & ValidityDelay & ")"
            If (Me.PerformCommand(Query) > 0) Then RecsChanged = True
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    '''<summary>
    ''' Obsolete. Do NOT use this function in MONITOR cycles!!!
    '''</summary>
    Public Function Inputs_SynchConfiguration(ByVal MacNum As String, _
                                              ByVal FeatSet As FeatureSet, _
                                              ByRef NeedsUpdate As Boolean) As Boolean
        Try
            ' Delegates with MultiBaseIndex = -1, which in MultiConfig style processes every
            ' input-channel record; SingleConfig style ignores the index. If the call throws, no
            ' value is assigned and the function returns the Boolean default, False.
            Inputs_SynchConfiguration = Inputs_SynchConfiguration(MacNum, FeatSet, -1, NeedsUpdate)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

    ''' <summary>
    '''Makes sure the Inputs table contains sufficient records in order to store configuration data for any/all
    '''independent MSI109(K) boards(s) at MacNum. It also ensures that if any input function or setup data has 
    '''changed for any input(s) on any board(s), this data is updated to the new requirements. If an existing function
    '''or setup data needs to be changed to support an updated Eprom version, handling for this condition is applied.
    '''<para>Obsolete. To be replaced in the future. Do NOT use this function in MONITOR cycles!!!</para>
    '''</summary>
    Public Function Inputs_SynchConfiguration(ByVal MacNum As String, _
                                              ByVal FeatSet As FeatureSet, _
                                              ByVal MultiBaseIndex As Integer, _
                                              ByRef NeedsUpdate As Boolean) As Boolean
        Try
            Dim Query, WhereCond As String
            Dim InputNum, Input_Type, TB_IN_Count, BaseIndex As Integer
            Dim CurInputs, CurChannels, CurInputConfig As Integer
            Dim Func As Integer
            Dim Led, ToolFlag As Integer
            Dim SIPSupport, IgnoreBootSupport, SIPFwdRequestSupport, ValidityDelaySupport, InputIsSingle As Boolean
            Dim InputConfigStyle As InputConfigStyles
            Dim Rows() As DataRow
            Dim dr As DataRow
            Dim box As dbBox = Nothing
            Dim props As dbProperties = Nothing
            Dim dbrec As dbInputChannel = Nothing
            Dim InConfig, ConfigValid As Boolean
            ' InputBaseIndices fixes the order in which base indices are processed, while
            ' InputBaseConfigs maps each base index to the configuration value used for its rows.
            Dim InputBaseIndices As List(Of Integer)
            Dim InputBaseConfigs As Dictionary(Of Integer, Integer)
            Dim configItems As List(Of Integer)
            Dim InputConfig As Integer
            Dim DevType As Integer
            Dim StndFuncDefault As Integer
            Dim devVer As Version
            ' Rows given defaults get ToolFlag = Unknown, which equals this value, so they always
            ' pass the re-sync check further down.
            Const ToolFlag_ClearVal As Integer = CInt(InputConfigs.Unknown)
            ' DoCleanup first marks that dtInputs holds pending deletes, inserts or edits. It is
            ' then reused as the ByRef result of the group-selection cleanup.
            Dim DoCleanup As Boolean
            Dim AllInputChannels As List(Of dbInputChannel) = Nothing
            Dim AllowsAutoDest As Boolean

            ' The result starts as True; only the explicit early exits and the exception handler
            ' return False.
            Inputs_SynchConfiguration = True
            NeedsUpdate = False
            DoCleanup = False

            ' Without a box record there is no device type, version or input count to sync
            ' against, so the call fails.
            If (Boxes_GetItem(box, MacNum) = False) Then
                Return False
            End If

            DevType = box.DevType
            devVer = box.GetVersion
            ' The style depends on the device type, the feature set and the firmware version, so
            ' the same device type can yield different styles.
            InputConfigStyle = DEVINFO(DevType).GetInputConfigStyle(FeatSet, devVer)
            ' Only SingleConfig and MultiConfig are handled. Any other style leaves the table
            ' untouched.
            If (InputConfigStyle <> InputConfigStyles.SingleConfig And InputConfigStyle <> InputConfigStyles.MultiConfig) Then
                Return True    'Not a supported device at this time. Just return
            End If

            ' CurInputs is the expected number of rows per base index and may be rewritten further
            ' down. CurChannels bounds the channel number given to defaulted rows.
            CurInputs = box.Inputs
            CurChannels = box.Channels
            CurInputConfig = box.InputConfig
            InputIsSingle = DeviceInfo.IsSampleDevice(MacNum)
            ' StndFuncDefault is the function given to defaulted rows and the fallback for Normal
            ' inputs whose stored function is not allowed.
            StndFuncDefault = DEVINFO(DevType).InputFuncDefault
            SIPSupport = DEVINFO(DevType).SIPSettings.HasFeature(devVer)
            IgnoreBootSupport = DEVINFO(DevType).Inputs_IgnoreBoot.HasFeature(FeatSet, devVer)
            SIPFwdRequestSupport = DEVINFO(DevType).Inputs_SIPFwdRequest.HasFeature(FeatSet, devVer)
            ValidityDelaySupport = DEVINFO(DevType).Inputs_ValidityDelay.HasFeature(FeatSet, devVer)
            InConfig = (CurInputConfig = CInt(InputConfigs.InConfig))    'set to True when the board can be configured
            ' The configuration types allowed for this device type; it is checked below before
            ' RLYX_Keypad is accepted.
            configItems = VoipDeviceInfo.DeviceInfo.GetInputConfigTypes(DevType)
            InputBaseIndices = New List(Of Integer)
            InputBaseConfigs = New Dictionary(Of Integer, Integer)

            Select Case InputConfigStyle
                Case InputConfigStyles.SingleConfig
                    ' When the box is not in InConfig state, its own InputConfig is used.
                    ' Otherwise the configuration comes from the properties record, and a missing
                    ' properties record fails the sync.
                    If (InConfig = False) Then
                        InputConfig = CurInputConfig
                    Else
                        If (Properties_GetItem(props, MacNum)) Then
                            InputConfig = props.InputConfig    ' 06.20.14 - Prevents updating Inputs table when configuration has not been defined yet
                        Else
                            Return False
                        End If
                    End If
                    ' SingleConfig style is handled as one base index, 0, that carries the single
                    ' configuration.
                    InputBaseIndices.Add(0)
                    InputBaseConfigs.Add(0, InputConfig)
                Case InputConfigStyles.MultiConfig
                    ' A non-negative MultiBaseIndex limits the sync to that one input-channel
                    ' record, which must exist. Otherwise every record is used. A repeated
                    ' BaseIndex would make Dictionary.Add throw, which ends in the catch and a
                    ' False result.
                    If (MultiBaseIndex >= 0) Then
                        If (InputChannels_GetItem(dbrec, MacNum, MultiBaseIndex) = False) Then
                            Return False
                        End If
                        InputBaseIndices.Add(dbrec.BaseIndex)
                        InputBaseConfigs.Add(dbrec.BaseIndex, dbrec.InputConfig)
                    Else
                        If (InputChannels_GetAll(MacNum, AllInputChannels) = False) Then
                            Return False
                        End If
                        For Each dbrec In AllInputChannels
                            InputBaseIndices.Add(dbrec.BaseIndex)
                            InputBaseConfigs.Add(dbrec.BaseIndex, dbrec.InputConfig)
                        Next
                    End If

            End Select

            ' With no base indices, for example MultiConfig with no input-channel records, no
            ' table work is done and the call returns True with NeedsUpdate False.
            If (InputBaseConfigs.Count > 0 And InputBaseIndices.Count > 0) Then
                WhereCond = Build_FieldMatchCond("BaseIndex", InputBaseIndices)
                ' Rows are ordered by BaseIndex, then InputNum, and limited to the base indices
                ' being processed, so rows of other base indices are never loaded, deleted or
                ' changed.
                Query = "SELECT * FROM INPUTS WHERE (MacNum='" & FixString(MacNum) & "') AND " & WhereCond & " ORDER BY BaseIndex, InputNum"

                ' All edits are made in memory on this table and saved in one adapter update at
                ' the end. An early Return before that point leaves the database untouched.
                Using dtInputs As New DataTable("INPUTS")
                    Using da = GetDbDataAdapter(Query)
                        ' FillSchema loads the column and key information that the command builder
                        ' needs later to generate the delete, insert and update statements.
                        da.FillSchema(dtInputs, SchemaType.Source)
                        da.Fill(dtInputs)

                        For Each BaseIndex In InputBaseIndices
                            ' Both values are reset for each base index, so a valid configuration
                            ' on one index cannot carry over to the next.
                            TB_IN_Count = 0    'reset value for each iteration
                            ConfigValid = False
                            InputConfig = InputBaseConfigs(BaseIndex)

                            ' A configuration equal to InConfig leaves ConfigValid False, as does
                            ' any value not defined in InputConfigs. For such a base index nothing
                            ' is deleted, added or normalized.
                            If (InputConfig <> CInt(InputConfigs.InConfig)) Then    'remove data for invalid connections
                                ConfigValid = [Enum].IsDefined(GetType(InputConfigs), InputConfig)
                                ' RLYX_Keypad is accepted only when the device type lists it among
                                ' its configuration types and this base index allows countdown.
                                If (ConfigValid And InputConfig = InputConfigs.RLYX_Keypad) Then
                                    If (Not configItems.Contains(InputConfigs.RLYX_Keypad)) Then
                                        ConfigValid = False
                                    ElseIf (Not DeviceInfo.InputChannelAllowsCountdown(BaseIndex)) Then
                                        ConfigValid = False
                                    End If
                                End If
                                ' VolumeUpDown needs the VolumeUpDown feature for this feature
                                ' set and version.
                                If (ConfigValid And InputConfig = InputConfigs.VolumeUpDown) Then    'new selection must only apply to supported base indicies
                                    If (Not DEVINFO(DevType).Inputs_VolumeUpDown.HasFeature(FeatSet, devVer)) Then
                                        ConfigValid = False
                                    End If
                                End If
                            End If

                            If (ConfigValid) Then
                                ' The terminal-block input count for the configuration is raised
                                ' to at least 1, so a configuration reporting 0 still treats input
                                ' 0 as in range when deciding whether to reapply defaults.
                                TB_IN_Count = DeviceInfo.GetTBInputCount(CType(InputConfig, InputConfigs))
                                TB_IN_Count = Math.Max(TB_IN_Count, 1)

                                ' Only for a sample device whose configuration is already set, and
                                ' only in SingleConfig style, is the box's input count rewritten to
                                ' match the configuration. If that fails, the whole sync fails.
                                If (InputIsSingle And Not InConfig) Then
                                    If (InputConfigStyle = InputConfigStyles.SingleConfig) Then
                                        If (TB_IN_Count <> CurInputs) Then    'reset number of inputs for I/O board
                                            ' If the new input count cannot be stored, the sync
                                            ' returns False before any row is deleted or saved.
                                            If (Boxes_SetNumInputs(MacNum, TB_IN_Count)) Then
                                                CurInputs = TB_IN_Count
                                            Else
                                                Return False
                                            End If
                                        End If
                                    End If
                                End If

                                ' Rows numbered at or above the current input count are marked
                                ' deleted. For example, with CurInputs = 4, rows 4 and 5 of this
                                ' base index go. Deleted rows no longer appear in the later Select
                                ' calls on this table.
                                Rows = Nothing
                                Query = String.Format("(BaseIndex={0}) AND (InputNum >= {1})", BaseIndex, CurInputs)
                                Rows = dtInputs.Select(Query)
                                For Each dr In Rows
                                    dr.Delete()
                                    DoCleanup = True
                                Next

                                ' One row is expected for each input 0 to CurInputs-1; a count of
                                ' 0 leaves no rows for this base index.
                                If (CurInputs > 0) Then
                                    For InputNum = 0 To CurInputs - 1
                                        Rows = Nothing
                                        Dim addNew As Boolean = False
                                        Dim UseDefaultFunc As Boolean = False
                                        Dim NeedsSave As Boolean = False

                                        ' The input type is derived per input from the device
                                        ' type, style, configuration and input number. It decides
                                        ' the forced function, the LED value and whether
                                        ' normalization runs at all.
                                        Input_Type = DeviceInfo.GetInputType(DevType, InputConfigStyle, CType(InputConfig, InputConfigs), InputNum)

                                        Query = String.Format("(BaseIndex={0}) AND (InputNum={1})", BaseIndex, InputNum)
                                        Rows = dtInputs.Select(Query)
                                        ' A missing row is created here with its key columns,
                                        ' filled in below, and added to the table only at the end
                                        ' of this pass.
                                        If (Rows.Length = 0) Then
                                            'No current record exists for this input. Add it now
                                            addNew = True
                                            UseDefaultFunc = True
                                            dr = dtInputs.NewRow()
                                            dr("MacNum") = MacNum
                                            dr("BaseIndex") = BaseIndex
                                            dr("InputNum") = InputNum
                                        Else
                                            dr = Rows(0)
                                            ' Defaults are reapplied when the configuration is
                                            ' Unknown, or when the input lies past the
                                            ' terminal-block count. With TB_IN_Count = 2 and
                                            ' CurInputs = 4, inputs 2 and 3 are reset.
                                            If (InputConfig = InputConfigs.Unknown) Then
                                                UseDefaultFunc = True
                                            ElseIf (InputNum >= TB_IN_Count) Then    ' added just in case multiple channels are selected
                                                UseDefaultFunc = True
                                            End If
                                        End If

                                        If (UseDefaultFunc) Then
                                            ' Defaulted rows are always saved, even when the
                                            ' defaults match what was already stored.
                                            NeedsSave = True    ' make sure this gets saved in all cases
                                            If (InputConfigStyle = InputConfigStyles.MultiConfig) Then
                                                ' MultiConfig rows map to their base index, SingleConfig
                                                ' rows to their input number. Either falls back to 0
                                                ' when past the channel count. With CurChannels = 2
                                                ' and BaseIndex 3, channel becomes 0.
                                                dr("channel") = If(BaseIndex < CurChannels, BaseIndex, 0)
                                            Else
                                                dr("channel") = If(InputNum < CurChannels, InputNum, 0)
                                            End If
                                            If (Input_Type = InputTypes.NotUsed) Then
                                                ' NotUsed inputs get function NotActive instead of
                                                ' the device default.
                                                dr("function") = InputFuncsStnd.NotActive
                                            Else
                                                dr("function") = StndFuncDefault
                                            End If
                                            dr("type") = CInt(InputTypes.Normal)
                                            dr("DestCode") = ""
                                            dr("SyslogMsg") = ""
                                            dr("ValAuto") = ""
                                            dr("ValSec") = ""
                                            dr("SIPAuto") = ""
                                            dr("SIPSec") = ""
                                            dr("Led") = 0
                                            ' Setting ToolFlag to Unknown makes the row equal
                                            ' ToolFlag_ClearVal, so the normalization block below
                                            ' runs for it unless the input type is NotUsed.
                                            dr("ToolFlag") = InputConfigs.Unknown
                                            dr("AccessLevel") = 2  '.Trans
                                            dr("Supervised") = False
                                            dr("AutoLink") = False
                                            dr("AccessNight") = 2  '.ASCII
                                            dr("AutoAnswer") = True
                                            dr("VoiceAnnounce") = False
                                            dr("StrobeGroup") = ""
                                            dr("StrobeDuration") = 0
                                            dr("AllowCancel") = False
                                            dr("SIPFwdRequest") = ""
                                            dr("ValidityDelay") = 0
                                            dr("IgnoreBoot") = False
                                            dr("DNDPriority") = 0
                                            dr("DNDDuration") = 0
                                            dr("DNDNotify") = 0
                                            dr("SMAddress") = ""
                                            dr("SMToken") = ""
                                            dr("SMPlaylist") = ""
                                            dr("SMProtocol") = 0
                                            dr("SMValidate") = False
                                            ' LockMsg is set only on new rows; existing rows keep
                                            ' their LockMsg even when all other defaults are
                                            ' reapplied.
                                            If (addNew) Then dr("LockMsg") = ""
                                        End If

                                        ' These are read after any defaults were applied, so they
                                        ' reflect the row as it now stands.
                                        Led = CInt(dr("Led"))
                                        ToolFlag = CInt(dr("ToolFlag"))
                                        Func = CInt(dr("function"))

                                        ' Normalization runs when the row was just defaulted, when
                                        ' its ToolFlag shows it was last normalized for another
                                        ' configuration, or always for Analog and Pwr_Loss inputs;
                                        ' NotUsed inputs never. For example, a Normal input whose
                                        ' ToolFlag already equals InputConfig is skipped, so its
                                        ' user settings stay as they are.
                                        If ((ToolFlag = ToolFlag_ClearVal) Or (ToolFlag <> InputConfig) _
                                        Or Input_Type = InputTypes.Analog _
                                        Or Input_Type = InputTypes.Pwr_Loss) AndAlso Input_Type <> InputTypes.NotUsed Then

                                            Select Case Input_Type
                                                Case InputTypes.Normal
                                                    ' A contact function not in the device's standard
                                                    ' list, or set to NotActive, falls back to the
                                                    ' default. Types without a case keep their stored
                                                    ' function.
                                                    If (Not DeviceInfo.GetStndInputFunctions(DevType, Input_Type, FeatSet).Contains(Func)) Then
                                                        Func = StndFuncDefault
                                                    Else
                                                        If (Func = InputFuncsStnd.NotActive) Then Func = StndFuncDefault
                                                    End If

                                                ' SpecialFunc, Analog, Pwr_Loss and SysBlocking
                                                ' inputs get a fixed function whatever was stored.
                                                Case InputTypes.SpecialFunc
                                                    Func = InputFuncsStnd.Silence

                                                Case InputTypes.Analog
                                                    Func = InputFuncsStnd.AnalogCapable
                                                Case InputTypes.Pwr_Loss
                                                    Func = InputFuncsStnd.PwrLoss

                                                Case InputTypes.SysBlocking
                                                    Func = InputFuncsStnd.BlockingErr
                                            End Select

                                            ' The row is written only when the value differs, so
                                            ' NeedsSave marks real changes.
                                            If (dr("function") <> Func) Then
                                                dr("function") = Func
                                                NeedsSave = True
                                            End If

                                            ' The LED value is recomputed from the style,
                                            ' configuration, input type and input number on every
                                            ' normalization pass.
                                            Led = DeviceInfo.GetInputLedValue(InputConfigStyle, InputConfig, Input_Type, InputNum)
                                            If (dr("Led") <> Led) Then
                                                dr("Led") = Led
                                                NeedsSave = True
                                            End If

                                            ' DestCode and SyslogMsg are kept only for
                                            ' CallerAction inputs and are blanked for any other
                                            ' function.
                                            If (Func <> InputFuncsStnd.CallerAction) Then
                                                If (Not String.IsNullOrWhiteSpace(CStr(dr("DestCode")))) Then
                                                    dr("DestCode") = ""
                                                    NeedsSave = True
                                                End If
                                                If (Not String.IsNullOrWhiteSpace(CStr(dr("SyslogMsg")))) Then
                                                    dr("SyslogMsg") = ""
                                                    NeedsSave = True
                                                End If
                                            End If

                                            ' The three DND fields are kept only for DoNotDisturb
                                            ' inputs and are zeroed otherwise.
                                            If (Func <> InputFuncsStnd.DoNotDisturb) Then
                                                If (dr("DNDPriority") <> 0) Then
                                                    dr("DNDPriority") = 0
                                                    NeedsSave = True
                                                End If
                                                If (dr("DNDDuration") <> 0) Then
                                                    dr("DNDDuration") = 0
                                                    NeedsSave = True
                                                End If
                                                If (dr("DNDNotify") <> 0) Then
                                                    dr("DNDNotify") = 0
                                                    NeedsSave = True
                                                End If
                                            End If

                                            ' The SM address, token, playlist, protocol and
                                            ' validate fields are kept only for AnnounceRemote
                                            ' inputs.
                                            If (Not Func = InputFuncsStnd.AnnounceRemote) Then
                                                If (Not String.IsNullOrWhiteSpace(CStr(dr("SMAddress")))) Then
                                                    dr("SMAddress") = ""
                                                    NeedsSave = True
                                                End If
                                                If (Not String.IsNullOrWhiteSpace(CStr(dr("SMToken")))) Then
                                                    dr("SMToken") = ""
                                                    NeedsSave = True
                                                End If
                                                If (Not String.IsNullOrWhiteSpace(CStr(dr("SMPlaylist")))) Then
                                                    dr("SMPlaylist") = ""
                                                    NeedsSave = True
                                                End If
                                                If (dr("SMProtocol") <> 0) Then
                                                    dr("SMProtocol") = 0
                                                    NeedsSave = True
                                                End If
                                                If (CBool(dr("SMValidate"))) Then
                                                    dr("SMValidate") = False
                                                    NeedsSave = True
                                                End If
                                            End If

                                            ' Strobe timer fields are kept only for Strobe inputs,
                                            ' the same rule Inputs_ResetStrobeTimerVals applies in
                                            ' SQL.
                                            If (Func <> InputFuncsStnd.Strobe) Then
                                                If (dr("StrobeDuration") <> 0) Then
                                                    dr("StrobeDuration") = 0
                                                    NeedsSave = True
                                                End If
                                                If (CBool(dr("AllowCancel"))) Then
                                                    dr("AllowCancel") = False
                                                    NeedsSave = True
                                                End If
                                            End If

                                            ' StrobeGroup is cleared whenever the final function
                                            ' does not allow a strobe group, independently of the
                                            ' Strobe timer rule above.
                                            If (Not DeviceInfo.InputFuncAllowsStrobeGroup(Func)) Then
                                                If (Not String.IsNullOrWhiteSpace(CStr(dr("StrobeGroup")))) Then
                                                    dr("StrobeGroup") = ""
                                                    NeedsSave = True
                                                End If
                                            End If

                                            ' **** Corrections for Activator Key Toner busy status
                                            AllowsAutoDest = DeviceInfo.InputFuncAllowsAutoDest(InputConfigStyle, Func)
                                            ' ValAuto and ValSec depend only on whether the
                                            ' function allows an automatic destination.
                                            If (Not AllowsAutoDest) Then
                                                If (Not String.IsNullOrWhiteSpace(CStr(dr("ValAuto")))) Then
                                                    dr("ValAuto") = ""
                                                    NeedsSave = True
                                                End If
                                                If (Not String.IsNullOrWhiteSpace(CStr(dr("ValSec")))) Then
                                                    dr("ValSec") = ""
                                                    NeedsSave = True
                                                End If
                                            End If
                                            ' SIPAuto and SIPSec are also cleared when the device
                                            ' version lacks SIP settings, even if the function
                                            ' allows an automatic destination.
                                            If ((Not AllowsAutoDest) Or Not SIPSupport) Then
                                                If (Not String.IsNullOrWhiteSpace(CStr(dr("SIPAuto")))) Then
                                                    dr("SIPAuto") = ""
                                                    NeedsSave = True
                                                End If
                                                If (Not String.IsNullOrWhiteSpace(CStr(dr("SIPSec")))) Then
                                                    dr("SIPSec") = ""
                                                    NeedsSave = True
                                                End If
                                            End If
                                            ' ****

                                            If ((Not DeviceInfo.InputFuncAllowsSIPFwdRequest(InputConfigStyle, Func) _
                                            Or Not SIPSupport Or Not SIPFwdRequestSupport) _
                                            AndAlso Not String.IsNullOrWhiteSpace(CStr(dr("SIPFwdRequest")))) Then
                                                ' SIPFwdRequest survives only when the function
                                                ' allows it and the device has both the SIP settings
                                                ' and the SIPFwdRequest feature.
                                                dr("SIPFwdRequest") = ""
                                                NeedsSave = True
                                            End If

                                            ' ValidityDelay survives only when the function allows
                                            ' it and the feature is present for this feature set
                                            ' and version.
                                            If ((Not DeviceInfo.InputFuncAllowsValidityDelay(Func) _
                                            Or Not ValidityDelaySupport) AndAlso dr("ValidityDelay") <> 0) Then
                                                dr("ValidityDelay") = 0
                                                NeedsSave = True
                                            End If

                                            ' IgnoreBoot survives only when the function allows it
                                            ' and the feature is present for this feature set and
                                            ' version.
                                            If ((Not DeviceInfo.InputFuncAllowsIgnoreBoot(Func) _
                                            Or Not IgnoreBootSupport) AndAlso dr("IgnoreBoot") <> False) Then
                                                dr("IgnoreBoot") = False
                                                NeedsSave = True
                                            End If

                                            ' ToolFlag records the configuration the row was last
                                            ' normalized for. After a change from one
                                            ' configuration to another, every row is normalized
                                            ' once, and later runs skip Normal inputs until the
                                            ' configuration changes again.
                                            If (dr("ToolFlag") <> InputConfig) Then
                                                dr("ToolFlag") = InputConfig
                                                NeedsSave = True
                                            End If
                                        End If

                                        ' The new row joins the table only once every column is
                                        ' set, so it is inserted complete.
                                        If (addNew) Then dtInputs.Rows.Add(dr)

                                        If (NeedsSave) Then
                                            DoCleanup = True
                                            ' NeedsUpdate is raised only for non-sample devices,
                                            ' and only when an existing row changed without
                                            ' defaults. Newly added or defaulted rows are saved
                                            ' but do not raise it.
                                            If (Not InputIsSingle And Not UseDefaultFunc) Then NeedsUpdate = True
                                        End If
                                    Next
                                End If
                            End If
                        Next

                        If (DoCleanup) Then
                            ' The builder derives the delete, insert and update statements from
                            ' the adapter's SELECT, and PerformUpdate sends the deletions,
                            ' additions and edits together.
                            Using cb = GetDbCommandBuilder(da)
                                da.DeleteCommand = cb.GetDeleteCommand()
                                da.InsertCommand = cb.GetInsertCommand()
                                da.UpdateCommand = cb.GetUpdateCommand()
                                PerformUpdate(da, dtInputs)
                            End Using
                        End If
                    End Using
                End Using
            End If

            If (DoCleanup) Then
                DoCleanup = False
                ' DoCleanup is cleared and passed ByRef, so afterwards it shows whether unused
                ' group selections were removed. A failure here returns False even though the
                ' INPUTS changes are already saved.
                If (GroupSelect_DeleteUnused(MacNum, DoCleanup) = False) Then
                    Return False
                ElseIf (DoCleanup And Not InputIsSingle) Then
                    NeedsUpdate = True
                End If
            End If

            ' Reached only when no early exit occurred, so the result is True here.
            Return Inputs_SynchConfiguration

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' Edits saved before the exception stay in the database, but the caller sees False and
            ' NeedsUpdate keeps whatever value it had reached.
            Return False
        End Try

    End Function

End Class    ' BaseAccess
