' Copies a chosen set of settings from the form's current box (m_MacNum, m_DevType, m_FeatSet,
' m_VersObj) to a list of destination boxes through dbAccess. The requested copy items are first
' mapped to category flags. Those flags decide which source records are read once up front and
' which feature types are fetched for all destinations in a single batch. Each destination then
' gets its own transaction: the requested items are filtered by the destination's device info,
' version and fetched features, written, the box is flagged update-required if anything changed,
' and the transaction is committed or rolled back. Per-destination outcomes go to UpdateItemResult
' and SuccessItems, while m_StopPressed can end the loop between destinations.
Option Strict On
Option Explicit On
Option Infer Off

Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports System.Threading

Partial Friend Class frmCopySettings
    Inherits System.Windows.Forms.Form

#Region "Thread Calls"

    ''' <summary>
    ''' This is the thread call that will be used to perform the copy property function for one or more boxes
    ''' </summary>
    ''' <param name="CopyItems">HashSet of the commands to sent to the destination items</param>
    ''' <param name="DestItems">List of destination items to send the commands to</param>
    ''' <param name="SuccessItems">List of the keys that were successful</param>
    ''' <returns>CopyResults specifying success or failure of set</returns>
    ''' <remarks></remarks>
    Private Function CopyProperties(CopyItems As HashSet(Of DeviceEnums.ItemsToCopy), DestItems As List(Of CopyDestItem), ByRef SuccessItems As List(Of String)) As CopyResults
        ' Declared outside the Try so the Catch can pass it to Transaction_Rollback. It is reset
        ' for each destination, filled by Transaction_Begin, and cleared again after a successful
        ' commit.
        Dim RollbackStr As String = ""

        Try
            Dim blnFailure As Boolean
            Dim srcFeatures As FeatureSet
            Dim destKey As String
            Dim destType As Integer
            Dim destVers As Version
            ' Shared out flag for the dbAccess calls that report whether they changed the
            ' destination; it is reset to False before the properties, comments and strobe calls
            ' so an earlier True is not counted twice.
            Dim blnDestItemChangedAny As Boolean
            Dim blnSettingsFlag As Boolean
            Dim blnPropsCopied As Boolean
            ' Source values read once before the loop and reused for every destination: the strobe
            ' priority, and whether the source box has IC enabled (which limits copying
            ' HttpsOnly).
            Dim intStrobePri As Integer
            Dim blnICEnabled As Boolean
            Dim dbStrobeItem As dbStrobe = Nothing
            Dim dbPropsItem As dbProperties = Nothing
            Dim dbCommentsItem As dbComments = Nothing
            Dim dbThisWebItem As dbWebInterface = Nothing
            Dim dbOtherWebItem As dbWebInterface = Nothing
            Dim lstCopyCmdEnums As List(Of DeviceEnums.ItemsToCopy) = Nothing
            Dim hsCopyCmdEnum As HashSet(Of DeviceEnums.ItemsToCopy) = Nothing
            Dim dicAllFeatures As Dictionary(Of String, FeatureSet) = Nothing

            ' SuccessItems is ByRef and replaced here, so the caller sees only ItemKey values of
            ' destinations that succeeded in this call.
            SuccessItems = New List(Of String)
            blnFailure = False

            'Check copy parameters
            Dim blnCopyWeb As Boolean = False
            ' These flags group the requested items into categories. Every Select case sets
            ' blnCopyWeb, so it is True whenever CopyItems has at least one entry, and it gates
            ' all source reads, the feature fetch and the per-destination transaction.
            Dim blnCopyGroupPolling As Boolean = False
            Dim blnCopyProps As Boolean = False
            Dim blnCopyComments As Boolean = False
            Dim blnCopyGroundSuper As Boolean = False
            Dim blnCopyGlobalPageVol As Boolean = False
            Dim blnCopySpeakerType As Boolean = False
            Dim blnCopyCallStatus As Boolean = False
            Dim blnCopyStrobePri As Boolean = False
            Dim blnCopyMCLoop As Boolean = False

            ' With an empty CopyItems no flag is set: nothing is read or written, and every
            ' destination is still reported as Success with no change.
            lstCopyCmdEnums = CopyItems.ToList
            If lstCopyCmdEnums.Count > 0 Then
                For Each cmdEnum As DeviceEnums.ItemsToCopy In lstCopyCmdEnums
                    Select Case cmdEnum
                        Case DeviceEnums.ItemsToCopy.PropComments
                            blnCopyWeb = True
                            blnCopyComments = True
                        ' The four ground supervision items share one flag; which of them is
                        ' actually copied is decided again per destination further down.
                        Case DeviceEnums.ItemsToCopy.GroundSupervise,
                            DeviceEnums.ItemsToCopy.GroundSupCode,
                            DeviceEnums.ItemsToCopy.GroundSupInterval,
                            DeviceEnums.ItemsToCopy.GroundSupMsg
                            blnCopyWeb = True
                            blnCopyProps = True
                            blnCopyGroundSuper = True
                        Case DeviceEnums.ItemsToCopy.GlobalPageVol
                            blnCopyWeb = True
                            blnCopyProps = True
                            blnCopyGlobalPageVol = True
                        Case DeviceEnums.ItemsToCopy.PropSpeakerType
                            blnCopyWeb = True
                            blnCopyProps = True
                            blnCopySpeakerType = True
                        ' All web interface items set blnCopyGroupPolling, which causes the source
                        ' web interface record and the source IC enabled state to be read.
                        Case DeviceEnums.ItemsToCopy.WebEnabled,
                            DeviceEnums.ItemsToCopy.WebLoginDur,
                            DeviceEnums.ItemsToCopy.WebHttps,
                            DeviceEnums.ItemsToCopy.WebPassHash
                            blnCopyWeb = True
                            blnCopyGroupPolling = True
                        Case DeviceEnums.ItemsToCopy.CallStatus_Display
                            blnCopyWeb = True
                            blnCopyProps = True
                            blnCopyCallStatus = True
                        Case DeviceEnums.ItemsToCopy.StrobePriority
                            blnCopyWeb = True
                            blnCopyStrobePri = True
                        Case DeviceEnums.ItemsToCopy.MCLoopBlocking
                            blnCopyWeb = True
                            blnCopyProps = True
                            blnCopyMCLoop = True
                        ' Any other item, such as log level, page delays, relay control, page
                        ' override, SIP active or GM cast active, is handled through the
                        ' properties copy only.
                        Case Else
                            blnCopyWeb = True
                            blnCopyProps = True
                    End Select
                Next
            End If

            'Get thisBox's properties
            If blnCopyWeb Then
                ' Source reads are chained on blnFailure: the first read that fails skips the
                ' rest, and through blnPropsCopied every destination is then marked failed without
                ' being touched.
                If blnCopyProps AndAlso blnFailure = False Then
                    If Not dbAccess.Properties_GetItem(dbPropsItem, m_MacNum) Then
                        blnFailure = True
                    End If
                End If
                If blnCopyComments AndAlso blnFailure = False Then
                    If Not dbAccess.Comments_GetItem(dbCommentsItem, m_MacNum) Then
                        blnFailure = True
                    End If
                End If
                If blnCopyStrobePri AndAlso blnFailure = False Then
                    ' Strobe_GetItem takes the key first and the output item second, unlike
                    ' Properties_GetItem and Comments_GetItem.
                    If Not dbAccess.Strobe_GetItem(m_MacNum, dbStrobeItem) Then
                        blnFailure = True
                    Else
                        intStrobePri = dbStrobeItem.StrobePriority
                    End If
                End If
                If blnCopyGroupPolling AndAlso blnFailure = False Then
                    If Not dbAccess.WebInterface_GetItem(m_MacNum, dbThisWebItem) Then
                        blnFailure = True
                    Else
                        ' IC state is read only when the source device type supports IC_Main with
                        ' its own features and version; otherwise blnICEnabled stays False, which
                        ' allows the source HttpsOnly value to be copied.
                        If DEVINFO(m_DevType).IC_Main.HasFeature(m_FeatSet, m_VersObj) Then
                            blnICEnabled = dbAccess.ICMain_GetICEnabled(m_MacNum)
                        End If
                    End If
                End If
            End If

            'Pull features for all destinations
            If blnCopyWeb Then
                Dim hsDestKeys As HashSet(Of String)
                Dim featuresList As List(Of DeviceEnums.FeatureTypes)

                hsDestKeys = New HashSet(Of String)
                ' featuresList starts empty; the ground supervision line below replaces it with
                ' that group's list and runs first, so the later lines only append to it.
                featuresList = New List(Of DeviceEnums.FeatureTypes)

                'Build features list
                If blnCopyGroundSuper Then featuresList = DeviceInfo.GetFeatureTypesForGroup(DeviceEnums.FeatureGroups.GroundSupervision)
                If blnCopyGlobalPageVol Then featuresList.Add(DeviceEnums.FeatureTypes.GB_GlobalPageVol)
                If blnCopySpeakerType Then featuresList.Add(DeviceEnums.FeatureTypes.GB_SpeakerType)
                If blnCopyMCLoop Then featuresList.Add(DeviceEnums.FeatureTypes.UTM_LoopBlocking)
                If blnCopyGroupPolling Then
                    Dim lstListFeatures As List(Of DeviceEnums.FeatureTypes)
                    lstListFeatures = DeviceInfo.GetFeatureTypesForGroup(DeviceEnums.FeatureGroups.WebInterface)
                    If lstListFeatures.Count > 0 Then featuresList.AddRange(lstListFeatures)
                    ' Web_Main is requested so AllowWebInterface can be judged per destination.
                    featuresList.Add(DeviceEnums.FeatureTypes.Web_Main)
                End If
                ' Page override has no category flag, so its feature type is requested straight
                ' from CopyItems.
                If CopyItems.Contains(DeviceEnums.ItemsToCopy.PropPageOverride) Then featuresList.Add(DeviceEnums.FeatureTypes.GB_OverrideOrigPage)
                If blnCopyStrobePri Then featuresList.Add(DeviceEnums.FeatureTypes.GB_StrobePriority)
                If blnCopyCallStatus Then
                    Dim lstListFeatures As List(Of DeviceEnums.FeatureTypes)
                    lstListFeatures = DeviceInfo.GetFeatureTypesForGroup(DeviceEnums.FeatureGroups.CallStatus)
                    If lstListFeatures.Count > 0 Then featuresList.AddRange(lstListFeatures)
                End If
                'Build key list
                If DestItems IsNot Nothing Then
                    For Each destDetail As CopyDestItem In DestItems
                        ' The HashSet drops repeated MacNum values, so a box listed twice as a
                        ' destination is fetched only once.
                        hsDestKeys.Add(destDetail.MacNum)
                    Next
                End If
                'Get all features
                If featuresList.Count > 0 And hsDestKeys.Count > 0 Then
                    ' One batch query returns the features of every destination keyed by MacNum.
                    ' If either list is empty no query runs and dicAllFeatures stays Nothing, so
                    ' every destination is checked with a Nothing feature set.
                    If Not dbAccess.Features_GetMultiSet(dicAllFeatures, featuresList, hsDestKeys, False) Then blnFailure = True
                End If
            End If

            ' Snapshot of the preparation result. If any source read or the feature fetch failed,
            ' every destination is reported Failed without a transaction.
            blnPropsCopied = Not blnFailure

            If DestItems IsNot Nothing AndAlso DestItems.Count > 0 Then

                For Each destDetail As CopyDestItem In DestItems
                    Dim blnItemFailed As Boolean
                    Dim blnItemChanged As Boolean

                    ' Per-destination state is reset here so one destination's failure or change
                    ' cannot leak into the next.
                    RollbackStr = ""
                    blnItemFailed = False
                    blnItemChanged = False

                    ' Stop is checked before each destination: destinations already committed keep
                    ' their changes, the remaining ones get no UpdateItemResult call, and the
                    ' whole call returns Failed.
                    If m_StopPressed Then
                        blnFailure = True
                        Exit For
                    Else
                        If blnPropsCopied = False Then
                            blnItemFailed = True
                        Else
                            ' Despite its name, srcFeatures holds the destination's fetched
                            ' feature set, or Nothing when the batch had no entry for this MacNum.
                            ' All HasFeature and Allow checks below receive it together with the
                            ' destination version.
                            srcFeatures = Nothing
                            destKey = destDetail.MacNum
                            destType = destDetail.DevType
                            destVers = destDetail.VersObj
                            ' A fresh set per destination, because each destination can accept a
                            ' different subset of the requested items.
                            hsCopyCmdEnum = New HashSet(Of DeviceEnums.ItemsToCopy)
                            If dicAllFeatures IsNot Nothing AndAlso dicAllFeatures.ContainsKey(destKey) Then srcFeatures = dicAllFeatures.Item(destKey)

                            'Copy selected paramaters
                            If blnCopyWeb Then
                                'Copy item begin
                                If Not dbAccess.Transaction_Begin(RollbackStr) Then
                                    ' If the transaction cannot be started, nothing is written for
                                    ' this destination and it is only reported as failed.
                                    blnItemFailed = True
                                Else
                                    'Copy properties
                                    If blnItemFailed = False Then
                                        If blnCopyProps Then
                                            ' Log level is copied only when the destination has
                                            ' one and uses the same log level style as the source
                                            ' device type.
                                            If (CopyItems.Contains(DeviceEnums.ItemsToCopy.PropLogLevel) AndAlso DEVINFO(destType).HasLogLevel AndAlso
                                                DEVINFO(m_DevType).LogLevelStyle = DEVINFO(destType).LogLevelStyle) Then
                                                hsCopyCmdEnum.Add(DeviceEnums.ItemsToCopy.PropLogLevel) 'Copying Log Level
                                            End If
                                            ' Page delays need UseSchedInfo on both the source and
                                            ' the destination device types.
                                            If (CopyItems.Contains(DeviceEnums.ItemsToCopy.PropPageDelays) AndAlso (DEVINFO(m_DevType).UseSchedInfo And DEVINFO(destType).UseSchedInfo)) Then
                                                hsCopyCmdEnum.Add(DeviceEnums.ItemsToCopy.PropPageDelays) 'Copying Sched Start Stop
                                            End If
                                            ' Relay control, SIP active and GM cast active are
                                            ' checked against the destination version only,
                                            ' without the fetched feature set.
                                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.PropRelayCtl) AndAlso DEVINFO(destType).RelayCtl.HasFeature(destVers) Then
                                                hsCopyCmdEnum.Add(DeviceEnums.ItemsToCopy.PropRelayCtl) 'Copying relay Pull
                                            End If
                                            If (CopyItems.Contains(DeviceEnums.ItemsToCopy.MCLoopBlocking) AndAlso DEVINFO(destType).AllowMCLoopBlocking(srcFeatures, destVers)) Then
                                                hsCopyCmdEnum.Add(DeviceEnums.ItemsToCopy.MCLoopBlocking) 'Copy MC Loop Blocking
                                            End If
                                            If (CopyItems.Contains(DeviceEnums.ItemsToCopy.GlobalPageVol) AndAlso DEVINFO(destType).GlobalPageVol.HasFeature(srcFeatures, destVers)) Then
                                                hsCopyCmdEnum.Add(DeviceEnums.ItemsToCopy.GlobalPageVol)  'Copy Global Page Volume
                                            End If
                                            If (CopyItems.Contains(DeviceEnums.ItemsToCopy.PropSpeakerType) AndAlso DEVINFO(destType).SpeakerType.HasFeature(srcFeatures, destVers)) Then
                                                hsCopyCmdEnum.Add(DeviceEnums.ItemsToCopy.PropSpeakerType)  'Copy Output Mode and Speaker Type
                                            End If
                                            If CopyItems.Contains(DeviceEnums.ItemsToCopy.PropPageOverride) AndAlso DEVINFO(destType).OverrideOrigPage.HasFeature(srcFeatures, destVers) Then
                                                hsCopyCmdEnum.Add(DeviceEnums.ItemsToCopy.PropPageOverride) 'Override Original Page
                                            End If
                                            If (CopyItems.Contains(DeviceEnums.ItemsToCopy.CallStatus_Display) AndAlso DEVINFO(destType).AllowCallStatusDisplay(srcFeatures, destVers)) Then
                                                hsCopyCmdEnum.Add(DeviceEnums.ItemsToCopy.CallStatus_Display)  'Copy Call Status Module
                                            End If
                                            If (CopyItems.Contains(DeviceEnums.ItemsToCopy.PropSIPActive) AndAlso DEVINFO(destType).SIPActive.HasFeature(destVers)) Then
                                                hsCopyCmdEnum.Add(DeviceEnums.ItemsToCopy.PropSIPActive)  'Copying SIP Active box level
                                            End If
                                            If (CopyItems.Contains(DeviceEnums.ItemsToCopy.PropGMCastActive) AndAlso DEVINFO(destType).GMCastActive.HasFeature(destVers)) Then
                                                hsCopyCmdEnum.Add(DeviceEnums.ItemsToCopy.PropGMCastActive)  'Copying GM Cast Active box level
                                            End If
                                            ' The ground supervision group is checked once for the
                                            ' destination; each of its four items is then added
                                            ' only if it was requested.
                                            If blnCopyGroundSuper AndAlso DEVINFO(destType).GroundSuper_Main.HasFeature(srcFeatures, destVers) Then
                                                If CopyItems.Contains(DeviceEnums.ItemsToCopy.GroundSupervise) Then
                                                    hsCopyCmdEnum.Add(DeviceEnums.ItemsToCopy.GroundSupervise)
                                                End If
                                                If CopyItems.Contains(DeviceEnums.ItemsToCopy.GroundSupCode) Then
                                                    hsCopyCmdEnum.Add(DeviceEnums.ItemsToCopy.GroundSupCode)
                                                End If
                                                If CopyItems.Contains(DeviceEnums.ItemsToCopy.GroundSupMsg) Then
                                                    hsCopyCmdEnum.Add(DeviceEnums.ItemsToCopy.GroundSupMsg)
                                                End If
                                                If CopyItems.Contains(DeviceEnums.ItemsToCopy.GroundSupInterval) Then
                                                    hsCopyCmdEnum.Add(DeviceEnums.ItemsToCopy.GroundSupInterval)
                                                End If
                                            End If
                                            ' Properties_CopySettings is called only when at least
                                            ' one property item survived the filters. It gets the
                                            ' source properties record and the filtered set for
                                            ' this destination.
                                            If hsCopyCmdEnum.Count > 0 Then
                                                blnDestItemChangedAny = False
                                                'Item exists, copy properties
                                                'Copy item properties
                                                If Not dbAccess.Properties_CopySettings(dbPropsItem, destDetail, srcFeatures, hsCopyCmdEnum, blnDestItemChangedAny, blnSettingsFlag) Then
                                                    blnItemFailed = True
                                                Else
                                                    ' blnItemChanged collects changes from every step,
                                                    ' so a single change anywhere makes the box
                                                    ' update-required.
                                                    If blnDestItemChangedAny Then blnItemChanged = True
                                                End If
                                            End If
                                        End If
                                    End If
                                    'Copy comments
                                    If blnItemFailed = False Then
                                        If blnCopyComments Then
                                            ' Comments are copied to every destination without a
                                            ' device or feature check, using the source comments
                                            ' read before the loop.
                                            blnDestItemChangedAny = False
                                            'Copy item comments
                                            If Not dbAccess.Comments_AddEdit(destKey, dbCommentsItem.Comments, blnDestItemChangedAny) Then
                                                blnItemFailed = True
                                            Else
                                                If blnDestItemChangedAny Then blnItemChanged = True
                                            End If
                                        End If
                                    End If
                                    'Copy Misc Comm Properties
                                    If blnItemFailed = False Then
                                        ' The strobe priority read once from the source is written
                                        ' only where the destination supports StrobePriority.
                                        If blnCopyStrobePri AndAlso DEVINFO(destType).StrobePriority.HasFeature(srcFeatures, destVers) Then
                                            blnDestItemChangedAny = False
                                            If Not dbAccess.Strobe_SetPriority(destKey, intStrobePri, blnDestItemChangedAny) Then
                                                blnItemFailed = True
                                            Else
                                                If blnDestItemChangedAny Then blnItemChanged = True
                                            End If
                                        End If
                                    End If
                                    'Copy Index 0 settings
                                    If blnItemFailed = False Then
                                        ' Web items are applied only where AllowWebInterface
                                        ' passes. If the destination's web record cannot be read,
                                        ' the web items are skipped without failing this
                                        ' destination.
                                        If blnCopyGroupPolling AndAlso DEVINFO(destType).AllowWebInterface(srcFeatures, destVers) Then
                                            If dbAccess.WebInterface_GetItem(destKey, dbOtherWebItem) Then
                                                'copy enabled 
                                                If blnItemFailed = False And CopyItems.Contains(DeviceEnums.ItemsToCopy.WebEnabled) AndAlso dbThisWebItem.WebEnabled <> dbOtherWebItem.WebEnabled Then
                                                    ' Enabled and login duration are written only when
                                                    ' they differ from the destination's current values,
                                                    ' so an equal value is counted as no change.
                                                    If dbAccess.WebInterface_SetEnabled(destKey, dbThisWebItem.WebEnabled) Then
                                                        blnItemChanged = True
                                                    Else
                                                        blnItemFailed = True
                                                    End If
                                                End If
                                                'copy login duration
                                                If blnItemFailed = False And CopyItems.Contains(DeviceEnums.ItemsToCopy.WebLoginDur) AndAlso dbThisWebItem.WebLoginDur <> dbOtherWebItem.WebLoginDur Then
                                                    If dbAccess.WebInterface_SetLoginDur(destKey, dbThisWebItem.WebLoginDur) Then
                                                        blnItemChanged = True
                                                    Else
                                                        blnItemFailed = True
                                                    End If
                                                End If
                                                'copy Hashed Password
                                                If blnItemFailed = False And CopyItems.Contains(DeviceEnums.ItemsToCopy.WebPassHash) Then
                                                    ' The password hash is copied only when the source
                                                    ' hash is not blank, the destination supports hashed
                                                    ' passwords and StrComp finds the two hashes
                                                    ' different.
                                                    If Not String.IsNullOrWhiteSpace(dbThisWebItem.WebPassHash) AndAlso DEVINFO(destType).Web_HashedPass.HasFeature(srcFeatures, destVers) AndAlso Not StrComp(dbThisWebItem.WebPassHash, dbOtherWebItem.WebPassHash) = 0 Then
                                                        If dbAccess.WebInterface_SetPassHash(destKey, dbThisWebItem.WebPassHash) Then
                                                            blnItemChanged = True
                                                        Else
                                                            blnItemFailed = True
                                                        End If
                                                    End If
                                                End If
                                                'copy HTTPS
                                                If blnItemFailed = False And CopyItems.Contains(DeviceEnums.ItemsToCopy.WebHttps) Then
                                                    If DEVINFO(destType).Web_Https.HasFeature(srcFeatures, destVers) Then
                                                        Dim httpsFlag As Boolean
                                                        Dim httpsOnlyFlag As Boolean
                                                        ' HttpsOnly is taken from the source only when HTTPS
                                                        ' is on and the source has no IC enabled; otherwise
                                                        ' False is written.
                                                        httpsFlag = dbThisWebItem.HttpsFlag
                                                        If httpsFlag And Not blnICEnabled Then
                                                            httpsOnlyFlag = dbThisWebItem.HttpsOnly
                                                        Else
                                                            httpsOnlyFlag = False
                                                        End If
                                                        ' HttpsOnly is also cleared when the destination has
                                                        ' IC enabled. For example, a source with HttpsFlag
                                                        ' True, HttpsOnly True and IC off, copied to a
                                                        ' destination with IC on, gets HttpsFlag True and
                                                        ' HttpsOnly False.
                                                        If httpsOnlyFlag AndAlso (DEVINFO(destType).IC_Main.HasFeature(srcFeatures, destVers) AndAlso
                                                            dbAccess.ICMain_GetICEnabled(destKey)) Then httpsOnlyFlag = False

                                                        ' The HTTPS values are written only when either
                                                        ' resulting flag differs from the destination's
                                                        ' stored values.
                                                        If httpsFlag <> dbOtherWebItem.HttpsFlag Or
                                                            httpsOnlyFlag <> dbOtherWebItem.HttpsOnly Then
                                                            If Not dbAccess.WebInterface_SetHttpsVals(destKey, httpsFlag, httpsOnlyFlag, blnDestItemChangedAny) Then
                                                                blnItemFailed = True
                                                            Else
                                                                If blnDestItemChangedAny Then blnItemChanged = True
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    'Set the Update Required Flag
                                    If blnItemFailed = False Then
                                        If blnItemChanged Then
                                            ' The update-required flag is set inside the same
                                            ' transaction, so it is committed or rolled back
                                            ' together with the settings it marks.
                                            If Not dbAccess.Boxes_SetUpdateRequired(True, destKey) Then
                                                blnItemFailed = True
                                            End If
                                        End If
                                    End If
                                    'Copy item end
                                    If blnItemFailed Then
                                        'item settings failed
                                        dbAccess.Transaction_Rollback()
                                    Else
                                        'Item selection succeeded
                                        If Not dbAccess.Transaction_Commit() Then
                                            ' A commit failure marks the destination failed after
                                            ' its writes were already attempted; no further
                                            ' rollback call is made for it here.
                                            blnItemFailed = True
                                        Else
                                            ' Cleared after commit so the Catch does not roll back
                                            ' with this destination's value once it is committed.
                                            RollbackStr = ""
                                        End If
                                    End If
                                    'Copy item end
                                End If
                            End If
                        End If

                        ' A failed destination marks the whole run failed, but the loop goes on to
                        ' the next destination. A successful one is recorded by ItemKey, not by
                        ' MacNum.
                        If blnItemFailed Then
                            'item settings failed
                            blnFailure = True
                            UpdateItemResult(destDetail.ItemKey, CopyResults.Failed)
                        Else
                            'Save success keys
                            SuccessItems.Add(destDetail.ItemKey)
                            'Item selection succeeded
                            UpdateItemResult(destDetail.ItemKey, CopyResults.Success)
                        End If
                    End If
                Next

            End If

            'Results
            If blnFailure Then
                ' The run is Failed if any destination failed, a preparation read failed, or stop
                ' was pressed; otherwise Success, including when DestItems is empty or Nothing.
                Return CopyResults.Failed
            Else
                Return CopyResults.Success
            End If

        Catch ex As Exception
            ' Any exception rolls back the transaction in progress using RollbackStr, writes the
            ' exception to the trace and returns Failed. SuccessItems keeps the keys added before
            ' the exception, and destinations not yet processed get no UpdateItemResult call.
            dbAccess.Transaction_Rollback(RollbackStr)
            Trace.WriteLine(ex.ToString)
            Return CopyResults.Failed
        End Try

    End Function

#End Region

End Class
