' Copies integration settings for Cistera, InformaCast, SynApps and sign displays from the source
' device onto a list of destination devices. The source device is described by the form's
' m_MacNum, m_DevType, m_FeatSet and m_VersObj fields. Each of the four Copy functions follows the
' same path: it reads the source records once, then for each CopyDestItem it opens a database
' transaction, writes the selected items, sets the target's update-required flag if anything
' changed, and commits or rolls back. Each target's outcome goes to UpdateItemResult, and
' SuccessItems collects the ItemKeys that succeeded. The shared m_StopPressed flag is checked
' before each target, and the source objects read up front are reused and stamped with each
' target's MacNum.
Imports Microsoft.VisualBasic.FileIO
Imports Nortavio.Common
Imports VIP102BTool.ColumnIndexes
Imports VIP102BTool.modVIPTool
Imports VIP102BTool.PublicEvents
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipSearch
Imports VoipShell

Partial Friend Class frmCopySettings
    Inherits Form

    ''' <summary>
    ''' Copies the Cistera server address and volume from the source device to each destination.
    ''' Each target is written in its own transaction, so one target's failure leaves the others
    ''' untouched. Returns Failed if any target failed, if Stop was pressed, or if an exception
    ''' escaped. Otherwise it returns Success.
    ''' </summary>
    Private Function CopyCistera(CopyItems As HashSet(Of DeviceEnums.ItemsToCopy),
                                 DestItems As List(Of CopyDestItem),
                                 ByRef SuccessItems As List(Of String)) As CopyResults
        Dim Tran As String
        Dim ErrOccurred, StopCopy, CopyFail, RecFound, ItemChanged, DevChanged As Boolean
        Dim CopyCist, HasVolume, HasAddress As Boolean
        Dim CopyResult As CopyResults
        Dim lclMacNum As String

        Dim DestItem As CopyDestItem

        Dim CisteraItem As dbCistera = Nothing
        Dim CopyCistItems As List(Of DeviceEnums.ItemsToCopy) = Nothing

        Tran = ""

        Try
            SuccessItems = New List(Of String)
            ErrOccurred = False
            CopyCist = False
            HasAddress = False
            HasVolume = False

            ' The HashSet is turned into a list only so it can be walked. Duplicates cannot occur,
            ' so each flag below is set at most once per item type.
            CopyCistItems = CopyItems.ToList

            ' Only CisteraAddrPort and CisteraVolume are acted on. If neither is selected, no
            ' transaction is opened and every target is reported as Success with nothing written.
            If (CopyCistItems.Count > 0) Then
                For Each Item In CopyCistItems
                    Select Case Item
                        Case DeviceEnums.ItemsToCopy.CisteraAddrPort
                            CopyCist = True
                            HasAddress = True
                        Case DeviceEnums.ItemsToCopy.CisteraVolume
                            CopyCist = True
                            HasVolume = True
                    End Select
                Next
            End If

            'Get Settings Record
            If (CopyCist) Then
                If (Not ErrOccurred) Then
                    ' The source Cistera record is read only when at least one Cistera item was
                    ' selected. CisteraItem stays Nothing otherwise, which is harmless because the
                    ' per-target writes are then skipped as well.
                    If (dbAccess.Cistera_GetItem(m_MacNum, CisteraItem) = False) Then
                        ErrOccurred = True
                    End If
                End If
            End If

            ' RecFound freezes the outcome of the source read. If the read failed, the loop still
            ' visits every target so that each one is reported as Failed, rather than aborting
            ' silently.
            RecFound = Not (ErrOccurred)

            If (DestItems IsNot Nothing) Then
                If (DestItems.Count > 0) Then
                    For Each DestItem In DestItems
                        Try
                            ' Tran and all per-target flags are reset at the top of each pass
                            ' because they are shared across iterations. A stale CopyFail or
                            ' DevChanged would otherwise leak into the next target.
                            Tran = ""
                            ItemChanged = False
                            StopCopy = False
                            CopyFail = False
                            DevChanged = False

                            ' Stop is honoured only between targets. The target being processed
                            ' when Stop is pressed finishes normally. The next pass exits here,
                            ' and that target and all later ones receive no result update because
                            ' StopCopy suppresses the Finally reporting.
                            If (m_StopPressed) Then
                                StopCopy = True
                                ErrOccurred = True
                                Exit For
                            End If

                            If (Not RecFound) Then
                                ' With no source record there is nothing to copy, so the target is
                                ' marked failed without opening a transaction.
                                CopyFail = True
                            Else
                                lclMacNum = DestItem.MacNum
                                If (CopyCist) Then
                                    ' Transaction_Begin fills in Tran. That value is what the
                                    ' Catch below hands to Transaction_Rollback if an exception
                                    ' occurs before commit.
                                    If (dbAccess.Transaction_Begin(Tran) = False) Then
                                        CopyFail = True
                                    Else
                                        If (Not CopyFail) Then
                                            'Address
                                            If (HasAddress) Then
                                                ItemChanged = False
                                                ' ItemChanged is reported back by the data layer and
                                                ' tells whether the target's stored address actually
                                                ' differed. Only a real change leads to the
                                                ' update-required flag being set further down.
                                                If (dbAccess.Cistera_SetAddress(lclMacNum,
                                                                              CisteraItem.CistServer,
                                                                              ItemChanged) = False) Then

                                                    CopyFail = True

                                                End If

                                                If (ItemChanged) Then
                                                    DevChanged = True
                                                End If

                                            End If
                                        End If

                                        If (Not CopyFail) Then
                                            If (HasVolume) Then
                                                ItemChanged = False
                                                ' The volume is written only if the address step did
                                                ' not fail. Once CopyFail is set, every later step
                                                ' in the transaction is skipped and the whole target
                                                ' is rolled back.
                                                If (dbAccess.Cistera_SetVolume(lclMacNum,
                                                                             CisteraItem.CistVolume,
                                                                             ItemChanged) = False) Then
                                                    CopyFail = True
                                                Else
                                                    If (ItemChanged) Then
                                                        DevChanged = True
                                                    End If
                                                End If
                                            End If
                                        End If

                                        If (Not CopyFail) Then
                                            If (DevChanged) Then
                                                ' The box is flagged for update only when at least
                                                ' one Cistera value really changed. A target whose
                                                ' values already matched the source commits with no
                                                ' flag change and is still reported as Success.
                                                If (dbAccess.Boxes_SetUpdateRequired(True, lclMacNum) = False) Then
                                                    CopyFail = True
                                                End If
                                            End If
                                        End If

                                        ' All writes for this target either commit together or
                                        ' roll back together. A failed commit also counts as a
                                        ' failure for this target.
                                        If (CopyFail) Then
                                            dbAccess.Transaction_Rollback()
                                        Else
                                            If (dbAccess.Transaction_Commit() = False) Then
                                                CopyFail = True
                                            Else
                                                ' Tran is cleared after a successful commit. An
                                                ' exception raised later in this pass then does not
                                                ' pass the already-committed transaction value to
                                                ' Transaction_Rollback.
                                                Tran = ""
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        Catch ex As Exception
                            ' Any exception inside a target's processing fails only that target.
                            ' Rollback uses Tran, which is still set if the transaction was opened
                            ' but not committed.
                            CopyFail = True
                            dbAccess.Transaction_Rollback(Tran)
                            Trace.WriteLine(ex.ToString())

                        Finally
                            ' The per-target result is reported here so it happens on every exit
                            ' path, including exceptions. The only exception is a Stop exit, which
                            ' reports nothing.
                            If (StopCopy) Then
                                'Do nothing
                            Else
                                If (CopyFail) Then
                                    ErrOccurred = True
                                    UpdateItemResult(DestItem.ItemKey, CopyResults.Failed)
                                Else
                                    SuccessItems.Add(DestItem.ItemKey)
                                    UpdateItemResult(DestItem.ItemKey, CopyResults.Success)
                                End If
                            End If
                        End Try
                    Next
                End If
            End If

            ' A single failed target makes the overall result Failed, even if every other target
            ' succeeded.
            If (ErrOccurred) Then
                CopyResult = CopyResults.Failed
            Else
                CopyResult = CopyResults.Success
            End If

        Catch ex As Exception
            ' This outer handler only catches errors outside the per-target Try, such as a failure
            ' while reading the source or building the item list.
            Trace.WriteLine(ex.ToString())
            CopyResult = CopyResults.Failed
        End Try

        Return CopyResult
    End Function

    ''' <summary>
    ''' Copies InformaCast settings and, optionally, the InformaCast external server list to each
    ''' destination. The server list is copied only when the source and target use compatible modes.
    ''' A target can end as Failed, Incomplete or Success. Incomplete means the transaction
    ''' committed the other items but skipped the servers or copied only part of the settings.
    ''' </summary>
    Private Function CopyInformaCast(CopyItems As HashSet(Of DeviceEnums.ItemsToCopy),
                                     DestItems As List(Of CopyDestItem),
                                     ByRef SuccessItems As List(Of String)) As CopyResults
        Dim Tran As String
        Dim ErrOccurred, StopCopy, CopyFail, DevsFailed, RecFound, RowChanged, DevsChanged, DevIncomplete, PartialCopy As Boolean
        Dim DataIndex As Integer
        Dim CopyResult As CopyResults
        Dim lclMacNum As String
        Dim lclDevType As Integer
        Dim lclVersObj As Version
        Dim lclFeatSet As FeatureSet

        Dim DestItem As CopyDestItem

        Dim ICMainItem As dbICMain = Nothing
        Dim CopyAllSettings As Boolean
        Dim CopyIcExtServers As Boolean
        Dim CopyIcManual As Boolean
        Dim CopyIcSnmpTraps As Boolean
        Dim DevChgdIcExtServers, DevIcManual, DevIcSnmpTraps, FoundSnmpTraps As Boolean
        Dim CopyIcExtServerList As List(Of dbICServer) = Nothing
        Dim DevIcExtServerList As List(Of dbICServer) = Nothing
        Dim SetIcExtServers As Boolean
        Dim CopyItemsList As HashSet(Of DeviceEnums.ItemsToCopy)
        Dim CopyItem As DeviceEnums.ItemsToCopy
        Dim FeatTypes As List(Of DeviceEnums.FeatureTypes)

        Tran = ""
        Try
            SuccessItems = New List(Of String)
            ErrOccurred = False
            DevsFailed = False
            CopyAllSettings = False
            CopyIcExtServers = False
            ' CopyItemsList is a separate set copied from CopyItems. IC_Servers is added to and
            ' removed from it per target, and this must not change the caller's set.
            CopyItemsList = New HashSet(Of DeviceEnums.ItemsToCopy)

            ' The source device's InformaCast mode is fixed once. Manual is checked first, so a
            ' source that supports both features counts as manual only. If the source has neither
            ' feature, both flags stay False and the server list is never copied to any target.
            If (DEVINFO(m_DevType).IC_Manual.HasFeature(m_FeatSet, m_VersObj)) Then
                CopyIcManual = True
            ElseIf (DEVINFO(m_DevType).IC_SnmpTraps.HasFeature(m_FeatSet, m_VersObj)) Then
                CopyIcSnmpTraps = True
            End If

            If CopyItems.Count > 0 Then
                CopyAllSettings = True

                ' CopyIcExtServers records whether IC_Servers was selected at all. The per-target
                ' logic below can drop IC_Servers from CopyItemsList, so this original choice is
                ' needed to restore it for the next target.
                If (CopyItems.Contains(DeviceEnums.ItemsToCopy.IC_Servers)) Then
                    CopyIcExtServers = True
                End If
                For Each CopyItem In CopyItems
                    CopyItemsList.Add(CopyItem)
                Next
            End If

            If (CopyAllSettings) Then
                'Get Source Data
                'Get Settings Record
                If (Not ErrOccurred) Then
                    ' The source InformaCast main record is required for every selected item. If
                    ' it cannot be read, RecFound becomes False and every target fails.
                    If (dbAccess.ICMain_GetItem(m_MacNum, ICMainItem) = False) Then
                        ErrOccurred = True
                    End If
                End If

                If (Not ErrOccurred) Then
                    If (CopyIcExtServers) Then
                        If (dbAccess.ICServers_GetAll(m_MacNum, CopyIcExtServerList) = False) Then
                            ErrOccurred = True
                        Else
                            ' SetIcExtServers becomes True as soon as one source server address
                            ' fails ValidIPSyntax, and the scan stops at that point. This flag
                            ' later decides whether a manual-mode server list may be copied onto a
                            ' target in SNMP-traps mode.
                            For Each Svr In CopyIcExtServerList
                                If (ValidIPSyntax(Svr.ServerAddress) = False) Then
                                    SetIcExtServers = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            End If

            ' RecFound captures whether every source read succeeded. If any read failed, each
            ' target is reported as Failed without being touched.
            RecFound = Not (ErrOccurred)

            If (DestItems IsNot Nothing) Then
                If (DestItems.Count > 0) Then

                    ' The target's feature set is loaded for both the InformaCast and SignDisplay
                    ' feature groups. The same list is reused for every target.
                    FeatTypes = DeviceInfo.GetFeatureTypesForGroups(New List(Of DeviceEnums.FeatureGroups) From {DeviceEnums.FeatureGroups.InformaCast, DeviceEnums.FeatureGroups.SignDisplay})

                    For Each DestItem In DestItems
                        Try
                            Tran = ""
                            RowChanged = False
                            StopCopy = False
                            CopyFail = False
                            DevsChanged = False
                            DevIncomplete = False
                            DevIcManual = False
                            DevIcSnmpTraps = False
                            DevChgdIcExtServers = False

                            ' Stop is checked before any work on a target. The target where the
                            ' loop stops, and all later ones, receive no result.
                            If (m_StopPressed) Then
                                StopCopy = True
                                ErrOccurred = True
                                Exit For
                            End If

                            If (Not RecFound) Then
                                CopyFail = True
                            Else
                                'Get Dest Feature Set
                                lclFeatSet = Nothing
                                lclMacNum = DestItem.MacNum
                                lclDevType = DestItem.DevType
                                lclVersObj = DestItem.VersObj
                                ' The target's own feature set, device type and version decide its
                                ' InformaCast mode, just as the source's do. If reading the
                                ' feature set fails, the target is failed, both mode flags stay
                                ' False, and no transaction is opened because CopyFail is already
                                ' set.
                                If (dbAccess.Features_GetDeviceSet(lclFeatSet, lclMacNum, FeatTypes, False) = False) Then
                                    CopyFail = True
                                ElseIf (DEVINFO(lclDevType).IC_Manual.HasFeature(lclFeatSet, lclVersObj)) Then
                                    DevIcManual = True
                                ElseIf (DEVINFO(lclDevType).IC_SnmpTraps.HasFeature(lclFeatSet, lclVersObj)) Then
                                    DevIcSnmpTraps = True
                                End If

                                ' Mode matrix: manual to manual and SNMP to SNMP copy the servers.
                                ' Manual to SNMP copies them only if every source address is a
                                ' valid IP; otherwise the target is Incomplete. SNMP to manual is
                                ' always Incomplete. A target with neither mode silently skips the
                                ' servers without being marked Incomplete.
                                If (CopyIcExtServers) Then
                                    If (CopyIcManual) Then
                                        If (DevIcManual) Then
                                            DevChgdIcExtServers = True
                                        ElseIf (DevIcSnmpTraps) Then
                                            If (SetIcExtServers) Then
                                                DevIncomplete = True
                                            Else
                                                DevChgdIcExtServers = True
                                            End If
                                        End If
                                    ElseIf (CopyIcSnmpTraps) Then
                                        If (DevIcManual) Then
                                            DevIncomplete = True
                                        ElseIf (DevIcSnmpTraps) Then
                                            DevChgdIcExtServers = True
                                        End If
                                    End If

                                    ' CopyItemsList is shared by all targets, so IC_Servers must
                                    ' be re-added or removed here for every target before
                                    ' ICMain_CopySettings sees the set. Skipping this would let
                                    ' one target's decision carry into the next.
                                    If (DevChgdIcExtServers) Then
                                        CopyItemsList.Add(DeviceEnums.ItemsToCopy.IC_Servers)
                                    Else
                                        CopyItemsList.Remove(DeviceEnums.ItemsToCopy.IC_Servers)
                                    End If
                                End If

                                ' If IC_Servers was the only selected item and was just removed,
                                ' the set is empty and no transaction is opened. The target's
                                ' result then comes from DevIncomplete alone. For example, an
                                ' SNMP-traps source and a manual target give Incomplete with
                                ' nothing written.
                                If (CopyAllSettings And (Not CopyFail) And (CopyItemsList.Count > 0)) Then
                                    ' A transaction is opened only if there is still something to
                                    ' copy for this target. It is also skipped if the target's
                                    ' feature set could not be read.
                                    If (dbAccess.Transaction_Begin(Tran) = False) Then
                                        CopyFail = True
                                    Else
                                        If (Not CopyFail) Then
                                            RowChanged = False
                                            FoundSnmpTraps = False
                                            ' The server list is touched only when IC_Servers was
                                            ' selected, the mode matrix allowed it for this
                                            ' target, and it is still in the shared set.
                                            If (CopyIcExtServers And DevChgdIcExtServers AndAlso CopyItemsList.Contains(DeviceEnums.ItemsToCopy.IC_Servers)) Then
                                                'Check for changes
                                                If (dbAccess.ICServers_GetAll(lclMacNum, DevIcExtServerList) = False) Then
                                                    CopyFail = True
                                                Else
                                                    ' FoundSnmpTraps here means that the target's server
                                                    ' list differs from the source's. A different count
                                                    ' alone is enough. When the counts are equal, the
                                                    ' entries are compared pairwise by position using
                                                    ' Equals, so the same servers in a different order
                                                    ' also count as a change.
                                                    If (CopyIcExtServerList.Count <> DevIcExtServerList.Count) Then
                                                        FoundSnmpTraps = True
                                                    End If

                                                    If (CopyIcExtServerList.Count > 0) Then
                                                        For DataIndex = 0 To CopyIcExtServerList.Count - 1
                                                            ' The shared source list is stamped with this
                                                            ' target's MacNum before the comparison and before
                                                            ' ICServers_Add. Each target therefore overwrites
                                                            ' the value left by the previous one, and the rows
                                                            ' added belong to the current target.
                                                            CopyIcExtServerList(DataIndex).MacNum = lclMacNum
                                                            If (FoundSnmpTraps = False) Then
                                                                If (DataIndex < DevIcExtServerList.Count) Then
                                                                    If (CopyIcExtServerList(DataIndex).Equals(DevIcExtServerList(DataIndex)) = False) Then
                                                                        FoundSnmpTraps = True
                                                                    End If
                                                                End If
                                                            End If
                                                        Next
                                                    End If
                                                    ' On any difference, the target's server rows are
                                                    ' all deleted and the full source list is added
                                                    ' back. The list is replaced as a whole, never
                                                    ' merged.
                                                    If (FoundSnmpTraps) Then
                                                        DevsChanged = True
                                                        If (CopyFail = False) Then
                                                            If (dbAccess.ICServers_Delete(lclMacNum, RowChanged) = False) Then
                                                                CopyFail = True
                                                            End If
                                                        End If
                                                        If (CopyFail = False) Then
                                                            If (dbAccess.ICServers_Add(CopyIcExtServerList) = False) Then
                                                                CopyFail = True
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                        If (CopyFail = False) Then
                                            RowChanged = False
                                            ' ICMainItem is the one source object shared by all
                                            ' targets. Its MacNum is set to the current target
                                            ' just before the copy call.
                                            ICMainItem.MacNum = lclMacNum
                                            ' ICMain_CopySettings receives the per-target
                                            ' CopyItemsList, so IC_Servers appears in it only when
                                            ' the mode matrix allowed it. It also receives the
                                            ' target's feature set and reports through PartialCopy
                                            ' whether only part of the selection could be applied.
                                            If (dbAccess.ICMain_CopySettings(ICMainItem, DestItem, lclFeatSet, CopyItemsList, RowChanged, PartialCopy) = False) Then
                                                CopyFail = True
                                            Else
                                                If (RowChanged) Then
                                                    DevsChanged = True
                                                End If
                                                ' A partial copy still commits. The target is
                                                ' reported as Incomplete instead of Success.
                                                If (PartialCopy) Then
                                                    DevIncomplete = True
                                                End If
                                            End If
                                        End If

                                        If (CopyFail = False) Then
                                            If (DevsChanged) Then
                                                ' The update-required flag is set if either the
                                                ' server list or the main row changed. Both feed the
                                                ' single DevsChanged flag.
                                                If (dbAccess.Boxes_SetUpdateRequired(True, lclMacNum) = False) Then
                                                    CopyFail = True
                                                End If
                                            End If
                                        End If

                                        ' Incomplete targets reach the commit branch too.
                                        ' Incomplete never causes a rollback; only CopyFail does.
                                        If (CopyFail) Then
                                            dbAccess.Transaction_Rollback()
                                        Else
                                            If (dbAccess.Transaction_Commit() = False) Then
                                                CopyFail = True
                                            Else
                                                Tran = ""
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        Catch ex As Exception
                            ' Any exception fails this target alone and rolls back its open
                            ' transaction, if there is one. The loop then continues with the next
                            ' target.
                            CopyFail = True
                            dbAccess.Transaction_Rollback(Tran)
                            Trace.WriteLine(ex.ToString())

                        Finally
                            ' Reporting precedence is Failed, then Incomplete, then Success. Only
                            ' Success targets are added to SuccessItems, so Incomplete ones are
                            ' left out of that list.
                            If (StopCopy) Then
                                'Do nothing
                            ElseIf (CopyFail) Then
                                ErrOccurred = True
                                UpdateItemResult(DestItem.ItemKey, CopyResults.Failed)

                            ElseIf (DevIncomplete) Then
                                DevsFailed = True
                                UpdateItemResult(DestItem.ItemKey, CopyResults.Incomplete)

                            Else
                                SuccessItems.Add(DestItem.ItemKey)
                                UpdateItemResult(DestItem.ItemKey, CopyResults.Success)
                            End If
                        End Try
                    Next
                End If
            End If

            ' Incomplete takes precedence over Failed in the overall result. For example, with
            ' three targets where one fails, one is Incomplete and one succeeds, the function
            ' returns Incomplete.
            If (DevsFailed) Then
                CopyResult = CopyResults.Incomplete
            ElseIf (ErrOccurred) Then
                CopyResult = CopyResults.Failed
            Else
                CopyResult = CopyResults.Success
            End If


        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

            ' If an exception escapes after some targets were already reported Incomplete, the
            ' overall result stays Incomplete instead of Failed, matching the precedence above.
            If (DevsFailed) Then
                CopyResult = CopyResults.Incomplete
            Else
                CopyResult = CopyResults.Failed
            End If
        End Try

        Return CopyResult
    End Function

    ''' <summary>
    ''' Copies SynApps main settings and, optionally, the SynApps server list to each destination.
    ''' The target's StaticServers flag is adjusted based on the DHCP setting of the source and of
    ''' the target. Each target has its own transaction. Returns Failed if any target failed or Stop
    ''' was pressed, and Success otherwise.
    ''' </summary>
    Private Function CopySynApps(CopyItems As HashSet(Of DeviceEnums.ItemsToCopy),
                                     DestItems As List(Of CopyDestItem),
                                     ByRef SuccessItems As List(Of String)) As CopyResults
        Dim Tran As String
        Dim ErrOccurred, StopCopy, CopyFail, RecFound, RowChanged, DevsChanged As Boolean
        Dim DataIndex As Integer
        Dim CopyResult As CopyResults
        Dim lclMacNum As String

        Dim DestItem As CopyDestItem
        Dim lclDhcp As Boolean
        Dim SynAppsMainItem, DestSynAppsMain As dbSynAppsMain
        Dim CopySynAppsServers, DestSynAppsServers As List(Of dbSynAppsServer)
        Dim CopyAllSettings, CopyExtServers As Boolean
        Dim CopyDhcp, ServersChanged As Boolean

        Tran = ""
        SynAppsMainItem = Nothing
        DestSynAppsMain = Nothing
        CopySynAppsServers = Nothing
        DestSynAppsServers = Nothing

        Try
            SuccessItems = New List(Of String)
            ErrOccurred = False
            CopyAllSettings = False
            CopyExtServers = False

            If (CopyItems.Count > 0) Then
                ' Any selected item enables the main-settings copy. SynAppsServers additionally
                ' enables the server-list replacement and the StaticServers adjustment.
                CopyAllSettings = True

                If (CopyItems.Contains(DeviceEnums.ItemsToCopy.SynAppsServers)) Then
                    CopyExtServers = True
                End If
            End If

            If (CopyAllSettings) Then
                If (Not ErrOccurred) Then
                    ' Network_GetDHCP returns the flag directly and has no failure path here, so
                    ' it never sets ErrOccurred.
                    CopyDhcp = dbAccess.Network_GetDHCP(m_MacNum)
                End If

                If (Not ErrOccurred) Then
                    ' The source SynApps main record is needed for every copy. If it cannot be
                    ' read, all targets are failed.
                    If (dbAccess.SynAppsMain_GetItem(m_MacNum, SynAppsMainItem) = False) Then
                        ErrOccurred = True
                    End If
                End If

                If (Not ErrOccurred) Then
                    If (CopyExtServers) Then
                        ' The source server list is read only when servers were selected.
                        ' Otherwise CopySynAppsServers stays Nothing and is never used.
                        If (dbAccess.SynAppsServers_GetAll(m_MacNum, CopySynAppsServers) = False) Then
                            ErrOccurred = True
                        End If
                    End If
                End If
            End If

            ' RecFound captures whether the source reads succeeded. If they did not, every target
            ' is reported Failed without a transaction.
            RecFound = Not (ErrOccurred)

            If (DestItems IsNot Nothing) Then
                If (DestItems.Count > 0) Then
                    For Each DestItem In DestItems
                        Try
                            Tran = ""
                            RowChanged = False
                            StopCopy = False
                            CopyFail = False
                            DevsChanged = False

                            ' Stop is checked between targets. Targets not yet reached get no
                            ' result.
                            If (m_StopPressed) Then
                                StopCopy = True
                                ErrOccurred = True
                                Exit For
                            End If

                            If (Not RecFound) Then
                                CopyFail = True
                            Else
                                lclDhcp = False
                                lclMacNum = DestItem.MacNum
                                ' The transaction covers the main-settings write, the server
                                ' replacement and the update-required flag, so they commit or roll
                                ' back together.
                                If (CopyAllSettings And Not CopyFail) Then
                                    If (dbAccess.Transaction_Begin(Tran) = False) Then
                                        CopyFail = True
                                    Else
                                        If (CopyFail = False) Then
                                            RowChanged = False
                                            ' Each target receives a Clone of the source main
                                            ' record with its own MacNum. StaticServers is then
                                            ' set on DestSynAppsMain, starting from the value the
                                            ' Clone carried.
                                            DestSynAppsMain = SynAppsMainItem.Clone
                                            DestSynAppsMain.MacNum = lclMacNum

                                            If (CopyExtServers) Then
                                                'Determine if current dhcp setting matches source
                                                lclDhcp = dbAccess.Network_GetDHCP(lclMacNum)

                                                ' Example: with source DHCP on, source StaticServers
                                                ' False, two servers and target DHCP on, the value
                                                ' stays False. With the target on static addressing,
                                                ' it becomes True. With the source on static
                                                ' addressing and the target on DHCP, it also becomes
                                                ' True. An empty source list always gives False.
                                                If (CopySynAppsServers.Count = 0) Then
                                                    DestSynAppsMain.StaticServers = False
                                                Else
                                                    If (lclDhcp) Then
                                                        DestSynAppsMain.StaticServers = If(CopyDhcp, DestSynAppsMain.StaticServers, True)
                                                    Else
                                                        DestSynAppsMain.StaticServers = True
                                                    End If
                                                End If
                                            End If

                                            ' The main settings are written using the caller's
                                            ' CopyItems. RowChanged reports whether the target's
                                            ' stored row actually differed.
                                            If (dbAccess.SynAppsMain_CopySettings(DestSynAppsMain, DestItem,
                                                                                CopyItems, RowChanged) = False) Then
                                                CopyFail = True
                                            Else
                                                If (RowChanged) Then
                                                    DevsChanged = True
                                                End If
                                            End If
                                        End If

                                        If (CopyFail = False) Then
                                            RowChanged = False
                                            ServersChanged = False
                                            If (CopyExtServers) Then
                                                ' The target's current server list is read inside
                                                ' the same transaction. It is used only for the
                                                ' comparison; the rows themselves are replaced
                                                ' below.
                                                If (dbAccess.SynAppsServers_GetAll(lclMacNum, DestSynAppsServers) = False) Then
                                                    CopyFail = True
                                                Else
                                                    'Check for changes
                                                    If (CopySynAppsServers.Count <> DestSynAppsServers.Count) Then
                                                        ServersChanged = True
                                                    End If

                                                    If (CopySynAppsServers.Count > 0) Then
                                                        For DataIndex = 0 To CopySynAppsServers.Count - 1
                                                            ' The shared source list is stamped with this
                                                            ' target's MacNum on every pass. SynAppsServers_Add
                                                            ' then writes the rows for the current target.
                                                            CopySynAppsServers(DataIndex).MacNum = lclMacNum
                                                            If (ServersChanged = False) Then
                                                                If (DataIndex < DestSynAppsServers.Count) Then
                                                                    If (StrComp(CopySynAppsServers(DataIndex).ServerAddress,
                                                                        DestSynAppsServers(DataIndex).ServerAddress, CompareMethod.Binary) = 0) Then
                                                                    Else
                                                                        ServersChanged = True
                                                                    End If
                                                                End If
                                                            End If
                                                        Next
                                                    End If

                                                    ' On a change, all of the target's server rows are
                                                    ' deleted and the source list is added in full. If
                                                    ' the source list is empty and the target had
                                                    ' servers, the counts differ and the target's rows
                                                    ' are deleted.
                                                    If (ServersChanged) Then
                                                        DevsChanged = True
                                                        If (CopyFail = False) Then
                                                            If (dbAccess.SynAppsServers_Delete(lclMacNum, RowChanged) = False) Then
                                                                CopyFail = True
                                                            End If
                                                        End If
                                                        If (CopyFail = False) Then
                                                            If (dbAccess.SynAppsServers_Add(CopySynAppsServers) = False) Then
                                                                CopyFail = True
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                        If (CopyFail = False) Then
                                            If (DevsChanged) Then
                                                ' The box is flagged for update if either the main
                                                ' row or the server list changed.
                                                If (dbAccess.Boxes_SetUpdateRequired(True, lclMacNum) = False) Then
                                                    CopyFail = True
                                                End If
                                            End If
                                        End If

                                        ' Rollback discards every write made for this target. A
                                        ' failed commit also marks the target Failed.
                                        If (CopyFail) Then
                                            dbAccess.Transaction_Rollback()
                                        Else
                                            If (dbAccess.Transaction_Commit() = False) Then
                                                CopyFail = True
                                            Else
                                                Tran = ""
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        Catch ex As Exception
                            ' An exception fails only this target. Rollback is given Tran, which
                            ' is cleared once a commit has succeeded.
                            CopyFail = True
                            dbAccess.Transaction_Rollback(Tran)
                            Trace.WriteLine(ex.ToString())

                        Finally
                            ' Stopped targets report nothing. Otherwise the target is reported
                            ' Failed or Success, and only successes go into SuccessItems.
                            If (StopCopy) Then
                                'Do nothing
                            ElseIf (CopyFail) Then
                                ErrOccurred = True
                                UpdateItemResult(DestItem.ItemKey, CopyResults.Failed)

                            Else
                                SuccessItems.Add(DestItem.ItemKey)
                                UpdateItemResult(DestItem.ItemKey, CopyResults.Success)
                            End If
                        End Try
                    Next
                End If
            End If

            ' Any failed target, or a Stop, makes the overall result Failed.
            If (ErrOccurred) Then
                CopyResult = CopyResults.Failed
            Else
                CopyResult = CopyResults.Success
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            CopyResult = CopyResults.Failed
        End Try

        Return CopyResult
    End Function

    ''' <summary>
    ''' Copies sign-display settings from the source to each destination. These cover the sign
    ''' record fields, countdown settings and the hourly brightness schedule. Each is applied only
    ''' where the target's features support it. Targets whose sign copy reports RemActivated are
    ''' Incomplete. An Incomplete target outweighs failures in the overall result.
    ''' </summary>
    Private Function CopySign(CopyItems As HashSet(Of DeviceEnums.ItemsToCopy),
                              DestItems As List(Of CopyDestItem),
                              ByRef SuccessItems As List(Of String)) As CopyResults
        Dim Tran As String
        Dim ErrOccurred, StopCopy, CopyFail, RecFound, RowChanged, RowsChanged, RowsFailed, SignSingleTone, RemActivated As Boolean
        Dim DevIncomplete, BrightChanged As Boolean
        Dim MaxLevel As Integer
        Dim CopyResult As CopyResults
        Dim lclMacNum As String
        Dim lclDevType As Integer
        Dim lclVersObj As Version
        Dim lclFeatSet As FeatureSet

        Dim DestItem As CopyDestItem
        Dim CopySignSettings As Boolean
        Dim SignItem As dbSign = Nothing
        Dim CountdownItem As dbCountdown = Nothing
        Dim SignBrightList As List(Of dbSignBrightness) = Nothing
        Dim DestSignBright As List(Of dbSignBrightness) = Nothing
        Dim DestBrightDict As Dictionary(Of Integer, dbSignBrightness) = Nothing
        Dim SignBright, DestBright As dbSignBrightness
        Dim StringList As List(Of DeviceEnums.ItemsToCopy) = Nothing
        Dim DevFeatureTypes As List(Of DeviceEnums.FeatureTypes)
        Dim CopySignBrightness, CopyCountdown As Boolean

        Tran = ""
        SignItem = Nothing
        CountdownItem = Nothing
        SignBrightList = Nothing
        DestSignBright = Nothing
        StringList = Nothing

        Try
            SuccessItems = New List(Of String)
            ErrOccurred = False
            RowsFailed = False
            CopySignSettings = False
            SignSingleTone = False
            CopySignBrightness = False
            CopyCountdown = False

            ' The selected items are sorted into three groups. SignCountdown and SignBrightTiming
            ' each enable one specialised path, and every other item sets SignSingleTone. That
            ' flag makes Signs_CopySettings handle the item as a sign record field.
            StringList = CopyItems.ToList()

            ' Any selected item other than SignCountdown or SignBrightTiming is treated as a
            ' sign-record field and copied through Signs_CopySettings.
            If (StringList.Count > 0) Then
                For Each TempItem In StringList
                    Select Case TempItem
                        Case DeviceEnums.ItemsToCopy.SignCountdown
                            CopySignSettings = True
                            CopyCountdown = True

                        Case DeviceEnums.ItemsToCopy.SignBrightTiming
                            CopySignSettings = True
                            CopySignBrightness = True

                        Case Else
                            CopySignSettings = True
                            SignSingleTone = True
                    End Select
                Next
            End If

            If (SignSingleTone) Then
                If (ErrOccurred = False) Then
                    ' The source sign record is read only when at least one sign record field was
                    ' selected. It is then adjusted once, here, before being reused for every
                    ' target.
                    If (dbAccess.Signs_GetItem(m_MacNum, SignItem) = False) Then
                        ErrOccurred = True
                    Else
                        ' When SignBrightMode is copied, the brightness flags are first made
                        ' consistent with the source's features. Example: a source with neither
                        ' timed brightness nor a light sensor ends with TimedBrightness False,
                        ' IgnoreLight True and EcoMode False. A source with timed brightness
                        ' switched on ends with IgnoreLight and EcoMode False.
                        If (CopyItems.Contains(DeviceEnums.ItemsToCopy.SignBrightMode)) Then
                            'Single Tone Item
                            'now I can fix the timed brightness and remote button dis/en-abling
                            If (DEVINFO(m_DevType).Sign_TimedBrightness.HasFeature(m_FeatSet, m_VersObj)) Then
                                If (SignItem.TimedBrightness) Then
                                    SignItem.IgnoreLight = False
                                    SignItem.EcoMode = False
                                End If
                            Else
                                SignItem.TimedBrightness = False
                            End If
                            If (SignItem.TimedBrightness = False) Then
                                If (DEVINFO(m_DevType).Sign_LightSensor.HasFeature(m_FeatSet, m_VersObj)) Then
                                Else
                                    SignItem.IgnoreLight = True
                                    SignItem.EcoMode = False
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            If (CopySignBrightness) Then
                If (ErrOccurred = False) Then
                    ' The source brightness schedule must exist and contain at least one row. An
                    ' empty schedule counts as a source error, so every target fails instead of
                    ' having its schedule wiped.
                    If (dbAccess.SignBrightness_GetAll(m_MacNum, SignBrightList) = False) Then
                        ErrOccurred = True
                    Else
                        If (SignBrightList.Count = 0) Then
                            ErrOccurred = True
                        End If
                    End If
                End If
            End If

            If (CopyCountdown) Then
                If (ErrOccurred = False) Then
                    ' The countdown record is read only when SignCountdown was selected.
                    If (dbAccess.Countdown_GetItem(m_MacNum, CountdownItem) = False) Then
                        ErrOccurred = True
                    End If
                End If
            End If

            ' RecFound is True only if every source read that was needed succeeded.
            RecFound = Not (ErrOccurred)

            If (DestItems IsNot Nothing) Then
                If (DestItems.Count > 0) Then
                    ' Only the SignDisplay feature group is loaded for each target. These are the
                    ' features checked below for countdown support, timed brightness and maximum
                    ' brightness.
                    DevFeatureTypes = DeviceInfo.GetFeatureTypesForGroup(DeviceEnums.FeatureGroups.SignDisplay)

                    For Each DestItem In DestItems
                        Try
                            Tran = ""
                            RowChanged = False
                            StopCopy = False
                            CopyFail = False
                            RowsChanged = False
                            DevIncomplete = False
                            RemActivated = False

                            ' Stop takes effect before the next target begins. That target and
                            ' later ones receive no result.
                            If (m_StopPressed) Then
                                StopCopy = True
                                ErrOccurred = True
                                Exit For
                            End If

                            If (Not RecFound) Then
                                CopyFail = True
                            Else
                                'Get Dest Feature Set
                                lclFeatSet = Nothing
                                lclMacNum = DestItem.MacNum
                                lclDevType = DestItem.DevType
                                lclVersObj = DestItem.VersObj
                                ' If the target's feature set cannot be read, CopyFail is set and
                                ' the transaction is never opened for this target.
                                If (dbAccess.Features_GetDeviceSet(lclFeatSet, lclMacNum, DevFeatureTypes, False) = False) Then
                                    CopyFail = True
                                End If

                                ' Nothing is written when no items were selected. The target is
                                ' still reported as Success.
                                If (CopySignSettings) Then
                                    If (CopyFail = False) Then
                                        If (dbAccess.Transaction_Begin(Tran) = False) Then
                                            CopyFail = True
                                        Else
                                            If (CopyFail = False) Then
                                                If (SignSingleTone) Then
                                                    RowChanged = False

                                                    ' The one shared SignItem is stamped with this
                                                    ' target's MacNum before each copy. The copy is
                                                    ' filtered by the caller's CopyItems and the
                                                    ' target's feature set.
                                                    SignItem.MacNum = lclMacNum
                                                    If (dbAccess.Signs_CopySettings(SignItem,
                                                                                  DestItem,
                                                                                  lclFeatSet,
                                                                                  CopyItems,
                                                                                  RowChanged,
                                                                                  RemActivated) = False) Then
                                                        CopyFail = True
                                                    Else
                                                        If (RowChanged) Then
                                                            RowsChanged = True
                                                        End If

                                                        ' RemActivated from the data layer marks the target
                                                        ' Incomplete. The sign-record changes still commit.
                                                        If (RemActivated) Then
                                                            DevIncomplete = True
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            If (CopyFail = False) Then
                                                If (CopyCountdown) Then
                                                    ' Countdown settings are skipped without error on
                                                    ' targets that lack the SignCD_Main feature. Such a
                                                    ' target can still report Success.
                                                    If (DEVINFO(lclDevType).SignCD_Main.HasFeature(lclFeatSet, lclVersObj)) Then
                                                        RowChanged = False
                                                        CountdownItem.MacNum = lclMacNum
                                                        If (dbAccess.Countdown_CopySettings(CountdownItem,
                                                                                            DestItem, lclFeatSet, CopyItems, RowChanged) = False) Then
                                                            CopyFail = True
                                                        Else
                                                            If (RowChanged) Then
                                                                RowsChanged = True
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            If (CopyFail = False) Then
                                                If (CopySignBrightness) Then
                                                    ' The schedule is copied only if the target supports
                                                    ' timed brightness and its own timed-brightness
                                                    ' setting is on. That setting is read after the sign
                                                    ' record was written in this transaction, so a
                                                    ' BrightMode copy made just before can decide it.
                                                    If (DEVINFO(lclDevType).Sign_TimedBrightness.HasFeature(lclFeatSet, lclVersObj)) Then
                                                        If (dbAccess.Signs_GetTimedBrightness(lclMacNum)) Then
                                                            DestBrightDict = Nothing
                                                            BrightChanged = False
                                                            If (dbAccess.SignBrightness_GetAll(lclMacNum, DestBrightDict) = False) Then
                                                                CopyFail = True
                                                            Else
                                                                ' MaxLevel depends on the target's device type and
                                                                ' feature set. It limits the source levels copied to
                                                                ' this target.
                                                                MaxLevel = DEVINFO(lclDevType).GetSignMaxBrightness(lclFeatSet)

                                                                '-Compare Lists
                                                                DestSignBright = New List(Of dbSignBrightness)
                                                                ' Each source row is cloned, stamped with the
                                                                ' target's MacNum and clamped to the target's
                                                                ' maximum. For example, a source level of 12 on a
                                                                ' target whose maximum is 8 is written as 8. The
                                                                ' clamped value is also the one compared against the
                                                                ' target.
                                                                For Each LoadSignBrightness In SignBrightList
                                                                    SignBright = LoadSignBrightness.Clone
                                                                    SignBright.MacNum = lclMacNum
                                                                    If (SignBright.BrightLevel > MaxLevel) Then
                                                                        SignBright.BrightLevel = MaxLevel
                                                                    End If
                                                                    DestSignBright.Add(SignBright)
                                                                    ' BrightChanged only gates the lookup. Once a
                                                                    ' difference is found, the loop keeps running so
                                                                    ' that DestSignBright still gets every clamped row.
                                                                    If (BrightChanged = False) Then
                                                                        DestBright = Nothing
                                                                        ' Target rows are looked up by HourID in the
                                                                        ' dictionary returned by SignBrightness_GetAll. A
                                                                        ' missing hour, a Nothing entry or a different level
                                                                        ' all count as a change.
                                                                        If (DestBrightDict.TryGetValue(SignBright.HourID, DestBright) = False) Then
                                                                            'Hour ID was not found in dictionary
                                                                            BrightChanged = True

                                                                        ElseIf (DestBright Is Nothing) Then
                                                                            'Should never happen, but...
                                                                            BrightChanged = True

                                                                        ElseIf (DestBright.BrightLevel <> SignBright.BrightLevel) Then
                                                                            'Brightness Levels are different
                                                                            BrightChanged = True
                                                                        End If
                                                                    End If
                                                                Next

                                                                ' On a change, all of the target's brightness rows
                                                                ' are deleted and the full clamped list is added,
                                                                ' replacing the schedule as a whole.
                                                                If (BrightChanged) Then
                                                                    RowsChanged = True
                                                                    If (CopyFail = False) Then
                                                                        If (dbAccess.SignBrightness_Delete(lclMacNum, RowChanged) = False) Then
                                                                            CopyFail = True
                                                                        End If
                                                                    End If

                                                                    If (CopyFail = False) Then
                                                                        If (dbAccess.SignBrightness_Add(DestSignBright) = False) Then
                                                                            CopyFail = True
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            If (CopyFail = False) Then
                                                If (RowsChanged) Then
                                                    ' The box is flagged for update if any of the sign
                                                    ' record, countdown or brightness writes changed
                                                    ' stored rows.
                                                    If (dbAccess.Boxes_SetUpdateRequired(True, lclMacNum) = False) Then
                                                        CopyFail = True
                                                    End If
                                                End If
                                            End If

                                            ' Incomplete targets still commit here. Only CopyFail
                                            ' triggers the rollback.
                                            If (CopyFail) Then
                                                dbAccess.Transaction_Rollback()
                                            Else
                                                If (dbAccess.Transaction_Commit() = False) Then
                                                    CopyFail = True
                                                Else
                                                    Tran = ""
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        Catch ex As Exception
                            ' An exception fails this target and rolls back its open transaction,
                            ' if there is one. The remaining targets are still processed.
                            CopyFail = True
                            dbAccess.Transaction_Rollback(Tran)
                            Trace.WriteLine(ex.ToString())

                        Finally
                            ' Precedence is Failed, then Incomplete, then Success. Only Success
                            ' targets are added to SuccessItems.
                            If (StopCopy = True) Then
                                'Do nothing
                            ElseIf (CopyFail = True) Then
                                ErrOccurred = True
                                UpdateItemResult(DestItem.ItemKey, CopyResults.Failed)

                            ElseIf (DevIncomplete) Then
                                RowsFailed = True
                                UpdateItemResult(DestItem.ItemKey, CopyResults.Incomplete)

                            Else
                                SuccessItems.Add(DestItem.ItemKey)
                                UpdateItemResult(DestItem.ItemKey, CopyResults.Success)
                            End If
                        End Try
                    Next

                End If
            End If

            ' One Incomplete target makes the overall result Incomplete, even if other targets
            ' failed.
            If (RowsFailed) Then
                CopyResult = CopyResults.Incomplete
            ElseIf (ErrOccurred = True) Then
                CopyResult = CopyResults.Failed
            Else
                CopyResult = CopyResults.Success
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

            ' If an exception escapes after some targets were already reported Incomplete, the
            ' overall result stays Incomplete.
            If (RowsFailed) Then
                CopyResult = CopyResults.Incomplete
            Else
                CopyResult = CopyResults.Failed
            End If
        End Try

        Return CopyResult
    End Function

End Class
