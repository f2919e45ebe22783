Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataItems
Imports Nortavio.Common

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Private Methods"


    ''' <summary>
    ''' Checks dial code lengths in various tables in the database
    ''' </summary>
    ''' <param name="CodeLength">the required length for dial codes</param>
    ''' <param name="DetectOnly">set to true to stop checking further tables once invalid codes are found</param>
    ''' <param name="InvalidCodes">contains a listing of the invalid codes</param>
    ''' <returns>success (true) or failure (false)</returns>
    Public Function DialCodes_CheckLengths(ByVal CodeLength As Integer, ByVal DetectOnly As Boolean, ByRef InvalidCodes As List(Of dbCodeItem)) As Boolean
        ' This stays False unless every statement in the Try finishes. Any exception, or any check
        ' returning False, gives the caller False.
        Dim success As Boolean = False
        ' Every check reuses this one variable. It starts as Nothing, and each Else branch reads
        ' its Count. So every check that returns True must leave it set. Otherwise the
        ' NullReferenceException is caught below and the method returns False. It only ever feeds
        ' AddRange and is not returned.
        Dim InvalidCodesTemp As List(Of dbCodeItem) = Nothing

        ' Each guarded line parses as (Not DetectOnly) Or (DetectOnly And InvalidCodes.Count = 0),
        ' because And binds tighter than Or. The Else belongs to the inner If. Codes are merged
        ' only when the check returns True. On failure the line only sets FoundErrors.
        Try
            ' FoundErrors is set only when a table check itself returns False. Codes of the wrong
            ' length go into InvalidCodes and leave FoundErrors untouched, so a True result means
            ' every check ran, not that every code is valid. Callers must test InvalidCodes.Count
            ' for that.
            Dim FoundErrors As Boolean = False
            ' The caller's list is always replaced, so codes from an earlier call are dropped. The
            ' empty list also lets the first check run in detect-only mode. After that, the first
            ' check that adds codes skips every check below it, so the order of the checks decides
            ' which table gets reported. A check that returns False adds nothing, so later checks
            ' still run.
            InvalidCodes = New List(Of dbCodeItem)
            'check for presence of any invalid codes
            'do table CHANNELS fields DialCode as target
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "CHANNELS", "DialCode", "", CodeTypes.ChannelCode, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)
            'do table CODELIST fields DialCode as target
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "CODELIST", "DialCode", "", CodeTypes.ButtonCodes, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)
            'do table LOCKDOWN fields DialCode as target
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "LOCKDOWN", "DialCode", "", CodeTypes.LockdownCode, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)
            'do table HUNTGROUPS fields DialCode as target
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "HUNTGROUPS", "DialCode", "", CodeTypes.HuntGroupCode, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)

            'do table CHANNELS fields AutoDestination as target ALARMCALL
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "CHANNELS", "AutoDestination", "", CodeTypes.AutoDestCode, DevConditionTypes.ChannelAutoDest) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)
            'do table CHANNELS fields SecAutoDestination as target SECTIONALARMCALL
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "CHANNELS", "SecAutoDestination", "", CodeTypes.SecAutoDestCode, DevConditionTypes.ChannelSecAutoDest) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)

            'do table CHANNELS fields FwdBusy as target FORWARD_BUSY
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "CHANNELS", "FwdBusy", "", CodeTypes.FwdBusyCode, DevConditionTypes.ChannelFwdBusy) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)
            'do table CHANNELS fields FwdNoAnswer as target FORWARD_NOANSWER
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "CHANNELS", "FwdNoAnswer", "", CodeTypes.FwdNoAnswerCode, DevConditionTypes.ChannelFwdNoAnswer) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)

            'do table INPUTS fields ValAuto as target ALARM_FOLLOWVALAUTO
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "INPUTS", "ValAuto", "", CodeTypes.InputValAutoCode, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)
            'do table INPUTS fields ValSec as target ALARM_FOLLOWVALSEC
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "INPUTS", "ValSec", "", CodeTypes.InputValSecCode, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)
            'do table INPUTS fields DestCode as target ALARM_PAGEZONES
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "INPUTS", "DestCode", "", CodeTypes.InputAnnZones, DevConditionTypes.UseInputConfig) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)

            'do table INPUTCHANNELS fields SupExtDialCode as target SUPERVISIONDIAL/10 max length is 6 (SupExtDialCodeMaxLength)
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "INPUTCHANNELS", "SupExtDialCode", "", CodeTypes.SuperInputChnlCode, DevConditionTypes.InputSuper_Main) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)
            'do table CHANNELS fields SupExtDialCode as target SUPERVISIONDIAL/CONNECTION FAILURE max length is 6 (SupExtDialCodeMaxLength)
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "CHANNELS", "SupExtDialCode", "", CodeTypes.SuperChannelCode, DevConditionTypes.LineSupervision) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)
            'do table PROPERTIES fields GfSupExtDialCode as target GlobalSupervision/Failures max length is 6 (SupExtDialCodeMaxLength)
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "PROPERTIES", "GfSupExtDialCode", "", CodeTypes.SuperGroundCode, DevConditionTypes.GroundSuper_Main) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)
            'do table DEVSUPERITEMS field ItemText as target DEVICE SUPERVISION/Custom Dial (a.k.a Power Failure)
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "DEVSUPERITEMS", "ItemText", "", CodeTypes.SuperItemCode, DevConditionTypes.DevSuper_CodeMode) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)

            'do table STATICCACHE field DialCode as target CACHECODES
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "STATICCACHE", "DialCode", "", CodeTypes.StaticCacheCode, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)

            'do table GROUPS field GroupID as target CALLGROUPS
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "GROUPS", "GroupID", "", CodeTypes.GroupCacheCode, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)
            'do table CIDRINGING field Destination as target CALLERID
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "CIDRINGING", "Destination", "", CodeTypes.CIDDestCode, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)

            'do table CODETRANS field DialCode as target CODETRANS (except CODETRANS dialcode may be a number range which makes it exempt from this check)
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, False, "CODETRANS", "DialCode", "", CodeTypes.TranslateCode, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)
            'do table CODETRANS field Destination as target SPEEDDIAL/TRANSLATION
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "CODETRANS", "Destination", "", CodeTypes.TranslateDestCode, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)

            'do table SIPINTERCOM field DialCode as target SipIntercomDialCodes
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "SIPINTERCOM", "DialCode", "", CodeTypes.SIPIntercomCode, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)

            'do table INPUTS848 field DestCode as target INPUTDEST 848
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "INPUTS848", "DestCode", "", CodeTypes.InputDestination, DevConditionTypes.Use848Values) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)
            'do table INPUTS848 field DestCode as target INPUTDEST/POWER FAIL 848
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "INPUTS848", "DestCode", "", CodeTypes.CustomDialAlarm, DevConditionTypes.Use848Values) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)
            'do table RELAYS848 field FollowCode as target FOLLOWCODE
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "RELAYS848", "FollowCode", "OFF", CodeTypes.RelayFollowCode, DevConditionTypes.Use848Values) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)

            'do table RELAYGROUP field DialCode as target RELAYGROUPS
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "RELAYGROUP", "DialCode", "", CodeTypes.ControlGroupCode, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)
            'do table RELAYGROUPMEMS field DestCode as RELAYGROUPMEMS
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "RELAYGROUPMEMS", "DestCode", "", CodeTypes.ControlGroupMemCode, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)

            'do table HYBRIDPROPS field AccessDialCode as HYBRID DIAL
            'not as big of an issue for this one because of number ranges
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "HYBRIDPROPS", "AccessDialCode", "", CodeTypes.SystemAccessCode, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)

            'do table CODEMISC field DialCode as CODEMISCCODES/ACTIVATEDIALCODE
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "CODEMISC", "DialCode", "", CodeTypes.ActivateDialCode, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)

            'do table CODELIST field DialCode as CODELIST/INTERCOM
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "CODELIST", "DialCode", "", CodeTypes.SpeedDial, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)

            'do table CODEMISC field DialCode as CODEMISCCODES/PRIORITY CODE
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "CODEMISC", "DialCode", "", CodeTypes.PriorityCode, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)

            'do table CODELIST field DialCode as CODELIST/PAGING
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "CODELIST", "DialCode", "", CodeTypes.AutoPaging, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)

            'do table VIRTCODES field DialCode as VIRTCODES
            If Not DetectOnly Or DetectOnly And InvalidCodes.Count = 0 Then If Not DialCodes_CheckItemLengths(InvalidCodesTemp, CodeLength, True, "VIRTCODES", "DialCode", "", CodeTypes.VirtRelayCode, DevConditionTypes.AnyDevice) Then FoundErrors = True Else If InvalidCodesTemp.Count > 0 Then InvalidCodes.AddRange(InvalidCodesTemp)

            'If we were doing Detect only mode, no errors means return success 
            'otherwise invalid codes list contains items
            success = If(FoundErrors = False, True, False)

        Catch ex As Exception
            ' A failing check does not stop the loop, but an exception does. It ends the remaining
            ' checks at once, and the error goes only to the trace listeners.
            Trace.WriteLine(ex.ToString)
            ' InvalidCodes keeps whatever codes were merged before the exception. The caller may
            ' get a partial list together with a False result, so it should not treat that list as
            ' complete.
            success = False
        End Try

        ' This is the single exit point, so success and failure both come back through the ByRef
        ' list and this flag. In detect-only mode, a True result with a non-empty list means at
        ' least one table held a code of the wrong length, and the tables after it were not
        ' checked.
        Return success
    End Function


#End Region

End Class
