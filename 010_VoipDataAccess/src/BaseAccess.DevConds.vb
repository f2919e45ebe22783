' Rebuilds the DEVCONDS table so that it holds one row for each pairing of a device condition type
' with a device type that DEVINFO says has that condition, along with the version numbers that
' condition carries. DevConds_Synchronize loads the stored rows into a DataTable and adds an
' IsValid flag column. It then checks every nonzero condition type against every device type,
' marking rows to keep, adding new rows and changing rows whose version differs. A second pass
' turns each row's flag and DataRowState into a single INSERT, UPDATE or DELETE run straight
' against the database, so the DataTable serves only as a working copy for the comparison.
Imports System.Data.Common
Imports VDI = VoipDeviceInfo

Imports DE = VoipDeviceInfo.DeviceEnums
Imports FT = VoipDeviceInfo.FeatureTypes

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "DevConds Table Calls"
    ''' <summary>
    ''' Returns True only when every write affected exactly one row and no row threw. A failure on
    ''' one row is traced and the loop carries on, so a False result can still leave other rows
    ''' written. An exception outside the per-row handler, such as one from loading the table or
    ''' creating the commands, is traced and also ends in False.
    ''' </summary>
    Public Function DevConds_Synchronize() As Boolean
        Try
            Dim resultOK As Boolean = True

            ' ######################################################################
            Dim query As String = "SELECT * FROM DEVCONDS ORDER BY CondType, DevType"

            ' The ORDER BY only sets the order in which rows are later written. Matching is done
            ' with Rows.Find, which needs the table to have a primary key of CondType then
            ' DevType, in that order, to line up with keys(0) and keys(1) below.
            Using table As DataTable = FillDataTable("DEVCONDS", query, True)

                Dim devConstArray As Int32()
                Dim devConstType As DE.DeviceTypes

                Dim dataRow As DataRow
                Dim dataColumn As DataColumn

                ' ##################################################################
                ' Add additional columns to table
                dataColumn = New DataColumn("IsValid", GetType(Boolean))
                ' Every row loaded from the database starts with IsValid False. Only rows matched
                ' in the loop below are set True, and any row still False is deleted from the
                ' database in the second pass. The column itself is never stored, because the SQL
                ' commands name their own columns.
                dataColumn.DefaultValue = False

                table.Columns.Add(dataColumn)

                ' Each defined device type is tested against each condition type, so the work is
                ' the number of condition types times the number of device types, with a DEVINFO
                ' lookup for each pair.
                devConstArray = System.Enum.GetValues(GetType(DE.DeviceTypes))

                Dim condList As Int32() = System.Enum.GetValues(GetType(DE.DevConditionTypes))
                Dim condType As DE.DevConditionTypes

                For ndx As Int32 = 0 To condList.Length - 1
                    condType = condList(ndx)

                    ' Condition value 0 is never written, and any stored row with CondType 0 keeps
                    ' IsValid False and is deleted.
                    If (condType = 0) Then Continue For ' This is not actually a condition
                    For Each devType As DE.DeviceTypes In devConstArray
                        ' These stay 0 for Boolean conditions, so such rows store version 0.0.0;
                        ' only version-based conditions fill them in.
                        Dim majorVal As Int32 = 0
                        Dim minorVal As Int32 = 0
                        Dim buildVal As Int32 = 0

                        Dim hasCond As Boolean = False
                        Dim version As Version = Nothing

                        ' #############################################################################
                        ' Get major, minor, build for devCond if it has a version
                        Select Case condType
                            ' Each case either sets hasCond from a Boolean device property or
                            ' fetches a Version for the condition; no case sets both. A condition
                            ' type with no case here leaves hasCond False and version Nothing, so
                            ' no row is kept for it and any stored rows for it are deleted.
                            Case DE.DevConditionTypes.AllowNetChange ' BackPlateType
                                hasCond = Not DEVINFO(devType).FixedNetwork
                            Case DE.DevConditionTypes.BoxList ' BoxList ' ByteValue = version
                                version = DEVINFO(devType).BoxList.GetVersion()
                            Case DE.DevConditionTypes.BoxListIP ' BoxListIP
                                version = DEVINFO(devType).BoxListIP.GetVersion()
                            Case DE.DevConditionTypes.ChannelAutoDest ' ChannelAutoDest
                                hasCond = DEVINFO(devType).HasChannelAutoDest
                            Case DE.DevConditionTypes.ChannelAuxInput ' ChannelAuxInput
                                version = DEVINFO(devType).ChannelAuxInput.GetVersion()
                            Case DE.DevConditionTypes.ChannelFwdBusy ' ChannelFwdBusy
                                hasCond = DEVINFO(devType).HasChannelFwdBusy
                            Case DE.DevConditionTypes.ChannelFwdNoAnswer ' ChannelFwdNoAnswer
                                version = DEVINFO(devType).ChannelFwdNoAnswer.GetVersion()
                            Case DE.DevConditionTypes.ChannelIncompleteMsg
                                version = DEVINFO(devType).ChannelIncompleteMsg.GetVersion()
                            Case DE.DevConditionTypes.ChannelRecVol
                                version = DEVINFO(devType).ChannelRecVol.GetVersion()
                            Case DE.DevConditionTypes.ChannelXmtVol
                                version = DEVINFO(devType).ChannelXmtVol.GetVersion()
                            Case DE.DevConditionTypes.ChannelPreAnnounce
                                version = DEVINFO(devType).ChannelPreAnnounce.GetVersion()
                            Case DE.DevConditionTypes.ChannelRingbackTone
                                version = DEVINFO(devType).ChannelRingbackTone.GetVersion()
                            Case DE.DevConditionTypes.ChannelSecAutoDest
                                version = DEVINFO(devType).ChannelSecAutoDest.GetVersion()
                            Case DE.DevConditionTypes.ChannelVolumes
                                version = DEVINFO(devType).ChannelVolumes.GetVersion()
                            Case DE.DevConditionTypes.CIDRinging
                                hasCond = DEVINFO(devType).HasCIDRinging
                            Case DE.DevConditionTypes.CodeList
                                version = DEVINFO(devType).CodeList.GetVersion()
                            Case DE.DevConditionTypes.CodeTranslation
                                version = DEVINFO(devType).CodeTranslation.GetVersion()
                            Case DE.DevConditionTypes.ControlGroups
                                hasCond = DEVINFO(devType).HasControlGroups
                            Case DE.DevConditionTypes.ExcludeFromCodeList ' This device doesn't use the CodeList or Codetranslation tables
                                hasCond = DEVINFO(devType).ExcludeFromCodeList
                            Case DE.DevConditionTypes.FKBasedControlInt ' Standard Input types
                                ' True when the standard functions for this device's function-key
                                ' inputs include the Control feature; the third argument is passed
                                ' as Nothing.
                                hasCond = VDI.DeviceInfo.GetStndInputFunctions(devType, DE.InputTypes.FunctionKey, Nothing).Contains(FT.Control)
                            Case DE.DevConditionTypes.GMCastActive
                                version = DEVINFO(devType).GMCastActive.GetVersion
                            Case DE.DevConditionTypes.GroupCache
                                hasCond = DEVINFO(devType).HasGroupCache
                            Case DE.DevConditionTypes.GroupMembers
                                version = DEVINFO(devType).GroupMembers.GetVersion
                            Case DE.DevConditionTypes.GroupMemList
                                version = DEVINFO(devType).GroupMemList.GetVersion
                            Case DE.DevConditionTypes.GroupMulticast
                                version = DEVINFO(devType).GroupMulticast.GetVersion
                            Case DE.DevConditionTypes.ServerInputs
                                version = DEVINFO(devType).ServerInputs.GetVersion
                            Case DE.DevConditionTypes.LSSDevice
                                hasCond = DEVINFO(devType).LSSDevice
                            Case DE.DevConditionTypes.NeedsFirmware ' A bootloader resides in IMG file
                                hasCond = DEVINFO(devType).NeedsFirmware
                            Case DE.DevConditionTypes.PrivacyTone
                                hasCond = DEVINFO(devType).HasChannelPrivacyTone
                            Case DE.DevConditionTypes.RealTimeVolume
                                version = DEVINFO(devType).RealTimeVolume.GetVersion
                            Case DE.DevConditionTypes.RouterVals
                                hasCond = DEVINFO(devType).RouterVals
                            Case DE.DevConditionTypes.ScopeDefs
                                version = DEVINFO(devType).ScopeDefs.GetVersion
                            Case DE.DevConditionTypes.SecureDest
                                version = DEVINFO(devType).SecureDest.GetVersion
                            Case DE.DevConditionTypes.SecureSource
                                version = DEVINFO(devType).SecureSource.GetVersion
                            Case DE.DevConditionTypes.SIPActive
                                version = DEVINFO(devType).SIPActive.GetVersion
                            Case DE.DevConditionTypes.SIPAddressItem
                                ' This condition takes its version from SIPSettings, and only when
                                ' the device's SIPAddressItem flag is set; otherwise version stays
                                ' Nothing and no row is kept.
                                If (DEVINFO(devType).SIPAddressItem) Then
                                    version = DEVINFO(devType).SIPSettings.GetVersion
                                End If
                            Case DE.DevConditionTypes.SIPAddressList
                                version = DEVINFO(devType).SIPAddressList.GetVersion
                            Case DE.DevConditionTypes.SIPAdvanced
                                ' Only SIPLevels.Advanced qualifies here, while SIPSettings below
                                ' accepts any level except None.
                                If (DEVINFO(devType).SIPLevel = DE.SIPLevels.Advanced) Then
                                    version = DEVINFO(devType).SIPSettings.GetVersion
                                End If
                            Case DE.DevConditionTypes.SIPSettings
                                If (DEVINFO(devType).SIPLevel <> DE.SIPLevels.None) Then
                                    version = DEVINFO(devType).SIPSettings.GetVersion
                                End If
                            Case DE.DevConditionTypes.SIPTrunk
                                version = DEVINFO(devType).SIPModeTrunk.GetVersion
                            Case DE.DevConditionTypes.StaticCache
                                hasCond = DEVINFO(devType).HasStaticCache
                            Case DE.DevConditionTypes.UploadFiles
                                hasCond = DEVINFO(devType).UploadFilesPossible
                            Case DE.DevConditionTypes.Use848Values
                                hasCond = DEVINFO(devType).Use848Values
                            Case DE.DevConditionTypes.UseInputConfig
                                version = DEVINFO(devType).UseInputConfig.GetVersion
                            Case DE.DevConditionTypes.UseSchedInfo
                                hasCond = DEVINFO(devType).UseSchedInfo
                            Case DE.DevConditionTypes.UsesCodes
                                hasCond = Not DEVINFO(devType).IgnoresCodes
                            Case DE.DevConditionTypes.VolumeOffsets
                                hasCond = DEVINFO(devType).UseVolumeOffsets
                            Case DE.DevConditionTypes.ExcludeFromCache
                                hasCond = DEVINFO(devType).ExcludeFromCache
                            Case DE.DevConditionTypes.AutoDestItem
                                hasCond = DEVINFO(devType).AutoDestItem
                            Case DE.DevConditionTypes.OneWayFlag
                                version = DEVINFO(devType).OneWayFlag.GetVersion
                            Case DE.DevConditionTypes.AllowClearDNS
                                hasCond = DEVINFO(devType).AllowClearDNS
                            Case DE.DevConditionTypes.HasSerialCards
                                hasCond = DEVINFO(devType).HasSerialCards
                            Case DE.DevConditionTypes.AlwaysSecure
                                hasCond = DEVINFO(devType).AlwaysSecureComm
                            Case DE.DevConditionTypes.RelayCtlReset
                                hasCond = DEVINFO(devType).RelayCtlReset
                            Case DE.DevConditionTypes.Ext848Values
                                version = DEVINFO(devType).Ext848Values.GetVersion
                            Case DE.DevConditionTypes.UseHuntGroups
                                hasCond = DEVINFO(devType).UseHuntGroups
                            Case DE.DevConditionTypes.HasStrobeProps
                                hasCond = DEVINFO(devType).HasStrobeProps
                            Case DE.DevConditionTypes.Polycom
                                version = DEVINFO(devType).Polycom.GetVersion
                            Case DE.DevConditionTypes.Cistera
                                version = DEVINFO(devType).Cistera.GetVersion
                            Case DE.DevConditionTypes.StrobeAdvanced
                                version = DEVINFO(devType).StrobeAdvanced.GetVersion
                            Case DE.DevConditionTypes.FlashGroups
                                version = DEVINFO(devType).FlashGroups.GetVersion
                            Case DE.DevConditionTypes.InformaCast
                                ' InformaCast, SNMP and the supervision conditions read properties
                                ' such as IC_Main, SNMP_Main and LineSuper_Main, whose names
                                ' differ from the condition names.
                                version = DEVINFO(devType).IC_Main.GetVersion
                            Case DE.DevConditionTypes.SIPPreAnnBasic
                                If (DEVINFO(devType).SIPLevel = DE.SIPLevels.Basic) Then
                                    ' Only devices at the Basic SIP level qualify, so devices at
                                    ' any other level get no row for this condition.
                                    version = DEVINFO(devType).SIPPreAnnBasic.GetVersion
                                End If
                            Case DE.DevConditionTypes.DefaultDHCP
                                version = DEVINFO(devType).DefaultDHCP.GetVersion
                            Case DE.DevConditionTypes.SNMP
                                version = DEVINFO(devType).SNMP_Main.GetVersion
                            Case DE.DevConditionTypes.LineSupervision
                                version = DEVINFO(devType).LineSuper_Main.GetVersion
                            Case DE.DevConditionTypes.InputSuper_Main
                                version = DEVINFO(devType).InputSuper_Main.GetVersion
                            Case DE.DevConditionTypes.GroundSuper_Main
                                version = DEVINFO(devType).GroundSuper_Main.GetVersion
                            Case DE.DevConditionTypes.LongAuxTones
                                ' This case compares the device's PropType with a single enum
                                ' value instead of reading a flag.
                                hasCond = DEVINFO(devType).PropType = DE.PropTypes.LongAuxiliaryTones
                            Case DE.DevConditionTypes.DevSuper_CodeMode
                                version = DEVINFO(devType).DevSuper_CodeMode.GetVersion
                            Case DE.DevConditionTypes.StaticFull
                                ' Not the best way to make this test, 
                                ' but will suffice for now
                                hasCond = DEVINFO(devType).StaticCacheType = DE.CacheTypes.Full
                            ' StaticFull and StaticUsed test the same StaticCacheType field
                            ' against different values, so a device can match at most one of them.
                            Case DE.DevConditionTypes.StaticUsed
                                ' Not the best way to make this test, 
                                ' but will suffice for now, just in case we use it in the future
                                hasCond = DEVINFO(devType).StaticCacheType = DE.CacheTypes.Used
                            Case DE.DevConditionTypes.EncryptComms
                                version = DEVINFO(devType).EncryptComms.GetVersion
                            Case DE.DevConditionTypes.LockdownList
                                version = DEVINFO(devType).LockdownList.GetVersion
                            Case DE.DevConditionTypes.DevCert_CSR
                                version = DEVINFO(devType).DevCert_CSR.GetVersion
                            Case DE.DevConditionTypes.ExtSuperList
                                version = DEVINFO(devType).ExtSuperList.GetVersion
                        End Select

                        ' attempt to retrieve version from hasCond
                        ' (this is just a convienience, 
                        ' this is how they should have set up the devCons)
                        If (Not hasCond AndAlso (version IsNot Nothing AndAlso VDI.VersFuncs.VersionIsDefined(version))) Then
                            ' A version counts only when it is not Nothing and VersionIsDefined
                            ' accepts it. For example, a defined version 2.5.3 sets hasCond True
                            ' and stores VersMajor 2, VersMinor 5 and VersBuild 3. A Boolean
                            ' condition that is already True skips this block and keeps 0, 0, 0.
                            hasCond = True
                            majorVal = version.Major
                            minorVal = version.Minor
                            buildVal = version.Build
                        End If

                        ' #############################################################################
                        ' If has Numeric Version or doesn't exist then
                        If (hasCond) Then
                            ' The key array must follow the primary key column order, CondType
                            ' first then DevType, or Find will not match the stored row.
                            Dim keys(1) As Object
                            keys(0) = condType
                            keys(1) = devType


                            ' A match means the pair is already stored. Nothing returned means the
                            ' pair is new to the table.
                            dataRow = table.Rows.Find(keys)

                            If (dataRow Is Nothing) Then ' If doesn't exist
                                ' NewRow fills IsValid with its default False, so it is set True
                                ' explicitly below. After Rows.Add the row's state is Added, which
                                ' the second pass turns into an INSERT.
                                dataRow = table.NewRow

                                dataRow("CondType") = condType
                                dataRow("DevType") = devType

                                dataRow("VersMajor") = majorVal
                                dataRow("VersMinor") = minorVal
                                dataRow("VersBuild") = buildVal

                                dataRow("IsValid") = True
                                table.Rows.Add(dataRow)
                            Else ' Otherwise, update version nums
                                ' The stored version is compared field by field with the computed
                                ' one, and all three fields must match for the row to be left as
                                ' it is.
                                Dim majorCopy As Int32 = dataRow("VersMajor")
                                Dim minorCopy As Int32 = dataRow("VersMinor")
                                Dim buildCopy As Int32 = dataRow("VersBuild")

                                If ((majorVal = majorCopy And minorVal = minorCopy) And buildVal = buildCopy) Then ' skip if the same
                                    dataRow("IsValid") = True
                                    ' Setting IsValid marks the row Modified. AcceptChanges
                                    ' returns it to Unchanged so the second pass sends no UPDATE
                                    ' for a row whose version has not changed. Without this call,
                                    ' every kept row would be rewritten with the same values.
                                    dataRow.AcceptChanges()
                                Else
                                    ' Leaving the row Modified here is what makes the second pass
                                    ' send an UPDATE. For example, a stored 1.0.0 against a
                                    ' computed 1.2.0 lands in this branch.
                                    dataRow("IsValid") = True ' set valid flag
                                    dataRow("VersMajor") = majorVal
                                    dataRow("VersMinor") = minorVal
                                    dataRow("VersBuild") = buildVal
                                End If
                            End If
                        End If
                    Next
                Next
                ' EndFor of all eDEV_COND_Values

                ' #############################################################################
                ' Delete all rows where dataRow("IsValid") = False
                Const devCond_Del_Cmd As String = "DELETE FROM DEVCONDS WHERE (CondType=?) AND (DevType=?)"
                Const devCond_Ins_Cmd As String = "INSERT INTO DEVCONDS ([CondType], [DevType], [VersMajor], [VersMinor], [VersBuild]) VALUES (?,?,?,?,?)"
                ' The ? markers are positional, so parameters are added in the order the markers
                ' appear in each statement. For UPDATE the three version values come first and the
                ' two keys last, which is why the update parameters below follow that order.
                Const devCond_Upd_Cmd As String = "UPDATE DEVCONDS SET VersMajor=?, VersMinor=?, VersBuild=? WHERE (CondType=?) AND (DevType=?)"

                ' The three commands are created once and reused for every row, with their
                ' parameters cleared and added again for each row.
                Using deleteCmd As DbCommand = GetDbCommand(devCond_Del_Cmd)
                    Using insertCmd As DbCommand = GetDbCommand(devCond_Ins_Cmd)
                        Using updateCmd As DbCommand = GetDbCommand(devCond_Upd_Cmd)
                            ' Every row is visited, including those left Unchanged. A valid
                            ' Unchanged row matches neither case of the Select Case below, so no
                            ' command runs for it.
                            For Each dataRow In table.Rows
                                ' An exception on one row is traced and clears resultOK, and the
                                ' loop then moves on to the remaining rows.
                                Try
                                    Dim condType2 As DE.DevConditionTypes = dataRow("CondType")
                                    devConstType = dataRow("DevType")

                                    Dim majorCopy As Int32 = dataRow("VersMajor")
                                    Dim minorCopy As Int32 = dataRow("VersMinor")
                                    Dim buildCopy As Int32 = dataRow("VersBuild")

                                    ' With IsValid True, state Added means insert and state
                                    ' Modified means update. IsValid False means the pair was in
                                    ' the database but no longer qualifies, so it is deleted
                                    ' whatever its state.
                                    If (dataRow("IsValid")) Then
                                        ' Insert New Row
                                        Select Case dataRow.RowState
                                            Case DataRowState.Added
                                                insertCmd.Parameters.Clear()

                                                insertCmd.Parameters.Add(GetDbParameter("@CondType", condType2))
                                                insertCmd.Parameters.Add(GetDbParameter("@DevType", devConstType))

                                                insertCmd.Parameters.Add(GetDbParameter("@VersMajor", majorCopy))
                                                insertCmd.Parameters.Add(GetDbParameter("@VersMinor", minorCopy))
                                                insertCmd.Parameters.Add(GetDbParameter("@VersBuild", buildCopy))

                                                ' PerformCommand's result is compared with 1, the
                                                ' single row each statement targets. Any other count
                                                ' marks the run as failed but does not stop the
                                                ' loop.
                                                If (PerformCommand(insertCmd) <> 1) Then
                                                    resultOK = False
                                                End If
                                                ' Update Existing Row
                                            Case DataRowState.Modified
                                                updateCmd.Parameters.Clear()

                                                updateCmd.Parameters.Add(GetDbParameter("@VersMajor", majorCopy))
                                                updateCmd.Parameters.Add(GetDbParameter("@VersMinor", minorCopy))
                                                updateCmd.Parameters.Add(GetDbParameter("@VersBuild", buildCopy))

                                                updateCmd.Parameters.Add(GetDbParameter("@CondType", condType2))
                                                updateCmd.Parameters.Add(GetDbParameter("@DevType", devConstType))

                                                ' An update that matches no row returns a count
                                                ' other than 1, for example when the row was removed
                                                ' from the database after the table was filled.
                                                If (PerformCommand(updateCmd) <> 1) Then
                                                    resultOK = False
                                                End If
                                        End Select
                                    Else
                                        ' Delete row
                                        deleteCmd.Parameters.Clear()
                                        deleteCmd.Parameters.Add(GetDbParameter("@CondType", condType2))
                                        deleteCmd.Parameters.Add(GetDbParameter("@DevType", devConstType))

                                        ' A delete that affects a number of rows other than 1 also
                                        ' fails the overall result.
                                        If (PerformCommand(deleteCmd) <> 1) Then
                                            resultOK = False
                                        End If
                                    End If
                                Catch ex As Exception
                                    resultOK = False
                                    ' ########################################################################
                                    ' Trace
                                    Trace.WriteLine(ex.ToString())
                                End Try
                            Next
                            ' Next DataRow
                        End Using
                    End Using
                End Using
            End Using

            ' Reached only when loading and both passes finished without an exception escaping the
            ' per-row handler; the table and the commands have been disposed by this point.
            Return resultOK
        Catch ex As Exception
            ' ####################################################################################################
            ' Trace
            Trace.WriteLine(ex.ToString())
        End Try

        ' Reached only after an exception outside the per-row handler has been traced, so any
        ' failure to load the table or build the commands ends here as False.
        Return False
    End Function

#End Region

End Class
