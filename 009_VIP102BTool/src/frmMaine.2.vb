Imports System.IO
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Partial Friend Class frmMaine
    Inherits Form

    Private Sub mnuAssignFallback_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAssignFallback.Click

        Dim chgsSaved As Boolean

        Try

            ' Or evaluates both operands left to right, so SaveCurrentFormData always runs and the
            ' ByRef chgsSaved it sets is read afterwards. The dialog opens if the call returns
            ' True or it reports saved changes.
            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Me.Cursor = Cursors.WaitCursor
                Dim newform As New frmAssignFallback
                newform.ShowDialog()
                RefreshDisplay(False, False, False, True)
                newform.Dispose()
            End If

        Catch ex As Exception
            ' Exceptions are only written to the trace output, and the user sees no message.
            Trace.WriteLine(ex.ToString)
        Finally
            ' Finally restores the cursor on every exit path, including exceptions thrown by the
            ' dialog.
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub mnuAssignIP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAssignIP.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                RefreshDisplay(False, False, False, True)
                If VerifyDevices(VoipDeviceInfo.DeviceEnums.VerifyTypes.BoxOrange) Then
                    Me.Cursor = Cursors.WaitCursor
                    Dim newform As New frmAssignIP
                    newform.SetAssignByAll()
                    newform.ShowDialog()
                    ' The wider refresh runs only when the form reports an assignment attempt.
                    ' Otherwise the earlier light refresh is enough.
                    If newform.TriedAssign = True Then
                        RefreshDisplay(False, True, True, True)
                    End If
                    newform.Dispose()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub mnuAssignNames_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAssignNames.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Me.Cursor = Cursors.WaitCursor
                Dim newform As New frmAssignNames
                newform.ShowDialog()
                ' The cursor is reset right after the dialog because the refresh below can take a
                ' while.
                Me.Cursor = Cursors.Default
                ' A full refresh runs only when at least one name was assigned, since names change
                ' what the tree shows.
                If newform.AnyAssigned = True Then
                    RefreshDisplay(True, True, True, True)
                Else
                    RefreshDisplay(False, False, False, True)
                End If
                newform.Dispose()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub mnuAssignNetwork_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAssignNetwork.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Me.Cursor = Cursors.WaitCursor
                Dim newform As New frmAssignNetwork
                newform.ShowDialog()
                RefreshDisplay(False, False, False, True)
                newform.Dispose()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub mnuBoxContextAssignIP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextAssignIP.Click

        Dim sMacNum As String = ""
        Dim sDevName As String = ""
        Dim iPos As Integer
        Dim iVerState As Integer
        Dim iVerify As Boolean
        Dim allowVerified As Boolean
        Dim chgsSaved As Boolean
        Dim allowBox As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then

                allowBox = GetSelectedBoxInfo(sMacNum, sDevName)
                RefreshDisplay(False, False, False, True)

                If allowBox Then

                    ' Sample devices are rejected before the device type lookup, so their MACs
                    ' never index DEVINFO.
                    If VoipDeviceInfo.DeviceInfo.IsSampleDevice(sMacNum) Then
                        MsgBox("The selected device is a sample device and does not require" & _
                               " IP address assignment using this method.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                               "Assignment Not Allowed")
                        Exit Sub
                    End If

                    ' The device type returned here is used directly as an index into DEVINFO.
                    iPos = dbAccess.Boxes_GetDeviceType(sMacNum)

                    ' Fixed-network device types are refused before any verification or database
                    ' state checks run.
                    If DEVINFO(iPos).FixedNetwork Then
                        Me.Cursor = Cursors.Default
                        MsgBox("The selected device cannot be assigned an IP address.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                               "Assignment Not Allowed")
                        Exit Sub
                    End If

                    ' A single-MAC set limits verification to the selected device.
                    Dim listMacs As New HashSet(Of String)
                    listMacs.Add(sMacNum)
                    If Not VerifyDevices(VoipDeviceInfo.DeviceEnums.VerifyTypes.OWSpeaker, listMacs) Then Exit Sub

                    Me.Cursor = Cursors.WaitCursor

                    ' AndAlso stops at the first failure, so iVerify is only filled in when the
                    ' scan state was read and allows assignment. Otherwise allowVerified stays
                    ' False and iVerify is never tested.
                    If dbAccess.Boxes_GetScanState(sMacNum, iVerState) AndAlso VoipDeviceInfo.DeviceInfo. _
                            StateAllowsAssignIP(iVerState) AndAlso dbAccess.Boxes_GetVerifiedState(sMacNum, iVerify) Then
                        allowVerified = True
                    End If

                    If Not allowVerified Then
                        Me.Cursor = Cursors.Default
                        MsgBox("The selected device cannot be assigned an IP address at this time.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                               "Assignment Error")
                        Exit Sub
                    End If

                    If Not iVerify Then
                        Me.Cursor = Cursors.Default
                        MsgBox("The selected device requires verification before assigning it an address.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                               "Verification Required")
                        Exit Sub
                    End If

                    ' The cursor is reset before the modal form opens, so the dialog does not show
                    ' a wait cursor.
                    Me.Cursor = Cursors.Default

                    Dim newform As New frmAssignIP
                    newform.SetAssignByMac(sMacNum)
                    newform.ShowDialog()

                    newform.Dispose()
                    ' The display is refreshed after every assignment dialog, whether or not an
                    ' address was actually assigned.
                    RefreshDisplay(False, True, True, True)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuBoxContextFirmware_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextFirmware.Click

        Dim sMacNum As String = ""
        Dim sDevName As String = ""
        Dim iPos As Integer
        Dim dboxItem As dbBox = Nothing
        Dim allowBox As Boolean
        Dim allowProgram As Boolean
        Dim allowVerify As Boolean
        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                allowBox = GetSelectedBoxInfo(sMacNum, sDevName)
                RefreshDisplay(False, False, False, True)

                If allowBox Then
                    Me.Cursor = Cursors.WaitCursor

                    If VoipDeviceInfo.DeviceInfo.IsSampleDevice(sMacNum) Then
                        Me.Cursor = Cursors.Default
                        MsgBox("This device is a sample device and cannot be programmed.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                               "Programming Not Allowed")
                        Exit Sub
                    End If

                    iPos = dbAccess.Boxes_GetDeviceType(sMacNum)

                    If Not DEVINFO(iPos).AllowProgramFirmware Then
                        Me.Cursor = Cursors.Default
                        MsgBox("This device cannot be programmed with the tool.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                               "Programming Not Allowed")
                        Exit Sub
                    End If

                    Dim listMacs As New HashSet(Of String)
                    listMacs.Add(sMacNum)
                    ' The same set is later handed to the firmware form as AllowedMacs,
                    ' restricting programming to this device.
                    If Not VerifyDevices(VoipDeviceInfo.DeviceEnums.VerifyTypes.BoxOrange_v10_1P2_FPGA_U3Up, listMacs) Then Exit Sub

                    Me.Cursor = Cursors.WaitCursor

                    If dbAccess.Boxes_GetItem(dboxItem, sMacNum) AndAlso VoipDeviceInfo.DeviceInfo. _
                            StateAllowsFirmware(dboxItem.ScanState) Then
                        allowProgram = True
                    End If

                    ' Boxes_GetItem can fail and leave dboxItem as Nothing. Both conditions are
                    ' plain Booleans, so the non-short-circuit Or is harmless here.
                    If dboxItem Is Nothing Or Not allowProgram Then
                        Me.Cursor = Cursors.Default
                        MsgBox("This device cannot be programmed at this time.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                               "Programming Error")
                        Exit Sub
                    End If

                    ' The verification requirement is waived only for a replaced device still in
                    ' scan state 4, the same state Replace requires. Unverified, replaced, state 4
                    ' skips the prompt. Unverified, replaced, state 3 is blocked, and so is
                    ' unverified and not replaced in any state.
                    If Not dboxItem.WasVerified AndAlso (Not dboxItem.WasReplaced Or dboxItem.ScanState <> 4) Then
                        allowVerify = True
                    End If

                    If allowVerify Then
                        Me.Cursor = Cursors.Default
                        MsgBox("This device requires verification before programming.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                               "Verification Required")
                        Exit Sub
                    End If

                    Me.Cursor = Cursors.Default

                    Dim newform As New frmFirmware
                    newform.ShowReplace = False
                    newform.AllowedMacs = listMacs
                    newform.ShowDialog()
                    newform.Dispose()

                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub mnuBoxContextRecovery_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextRecovery.Click

        Dim sMacNum As String = ""
        Dim sDevName As String = ""
        Dim allowRec As Boolean
        Dim dboxItem As dbBox = Nothing
        Dim allowBox As Boolean

        Try

            ' Recovery, remove and view files do not save pending form data first, unlike the
            ' other box commands.
            allowBox = GetSelectedBoxInfo(sMacNum, sDevName)

            If allowBox Then

                If VoipDeviceInfo.DeviceInfo.IsSampleDevice(sMacNum) Then
                    MsgBox("The selected device is a sample device and cannot be recovered.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                           "Recovery Not Allowed")
                    Exit Sub
                End If

                allowRec = False
                ' StateAllowsRecovery also takes WasRecovered, so the recovered flag can change
                ' the answer for the same scan state.
                If dbAccess.Boxes_GetItem(dboxItem, sMacNum) AndAlso VoipDeviceInfo.DeviceInfo.StateAllowsRecovery(dboxItem.ScanState, _
                            dboxItem.WasRecovered) Then
                    allowRec = True
                End If

                If Not allowRec Then
                    MsgBox("The selected device is not in a state that requires recovery.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                           "Recovery Not Required")
                    Exit Sub
                End If

                Dim newform As New frmRecovery
                newform.SingleMac = sMacNum
                newform.ShowDialog()

                newform.Dispose()

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuBoxContextRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextRemove.Click

        Dim allGood As Boolean
        Dim sMacNum As String = ""
        Dim sDevName As String = ""
        Dim allowBox As Boolean
        Dim isSample As Boolean
        Dim allowRefresh As Boolean
        Dim result As MsgBoxResult
        Dim sTransaction As String = ""
        Dim cleanupFlags As VoipDataAccess.DataSupport.DataCleanupFlags = Nothing

        Try

            allowBox = GetSelectedBoxInfo(sMacNum, sDevName)

            If allowBox Then

                ' DefaultButton2 makes No the default, so pressing Enter does not remove the
                ' device.
                result = MsgBox("Remove the device '" & sDevName & "' from the current scan results?", MsgBoxStyle.Question + _
                              MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Critical, "Remove Device")
                If result <> MsgBoxResult.Yes Then Exit Sub

                allGood = True
                Me.Cursor = Cursors.WaitCursor
                isSample = VoipDeviceInfo.DeviceInfo.IsSampleDevice(sMacNum)

                ' Everything from here to the commit runs in one transaction. Any failed step
                ' rolls all of it back, so the box row and its global data never end up
                ' half-removed.
                If Not dbAccess.Transaction_Begin(sTransaction) Then
                    allGood = False
                Else
                    If allGood Then
                        ' Real devices are only flagged as ignored and keep their row. Sample
                        ' devices are deleted outright together with their global data.
                        If Not isSample Then
                            If Not dbAccess.Boxes_SetIgnored(sMacNum) Then
                                allGood = False
                            End If
                        Else
                            If allGood AndAlso Not dbAccess.Boxes_Delete(sMacNum) Then
                                allGood = False
                            End If
                            If allGood AndAlso Not dbAccess.Devices_RemoveDataGlobal(sMacNum, cleanupFlags) Then
                                allGood = False
                            End If
                            ' Security is resynchronized only when the data cleanup reports that
                            ' security data changed. A Nothing flags object skips this step.
                            If allGood AndAlso cleanupFlags IsNot Nothing AndAlso cleanupFlags.SecurityChanged Then
                                If Not dbAccess.Security_Synchronize("", True) Then
                                    allGood = True
                                End If
                            End If
                        End If
                    End If

                    If allGood Then
                        ' The commit result replaces allGood, so a failed commit still shows the
                        ' error and skips the tree update.
                        allGood = dbAccess.Transaction_Commit()
                    Else
                        dbAccess.Transaction_Rollback()
                    End If
                End If

                If Not allGood Then
                    Me.Cursor = Cursors.Default
                    MsgBox("The selected device could not be removed at this time.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                           "Data Error")
                    Exit Sub
                End If

                ' The flag is raised only while the tree node is removed. The outer Finally clears
                ' it again, so an exception inside RemoveBoxNode cannot leave it set.
                m_IgnoreClicks = True
                allowRefresh = RemoveBoxNode(sMacNum)
                m_IgnoreClicks = False

                ' If the node could not be removed cleanly, the full refresh with every flag True
                ' rebuilds the display instead.
                If allowRefresh Then
                    If isSample Then
                        RefreshDisplay(False, True, True, True)
                    Else
                        RefreshDisplay(False, False, True, True)
                    End If
                Else
                    RefreshDisplay(True, True, True, True)
                End If

                ' Once no working boxes remain and the tree is empty, every box record is cleared
                ' in a separate transaction.
                If dbAccess.Boxes_GetNumWorking() = 0 AndAlso treeHW.GetNodeCount(True) = 0 Then
                    Try
                        ' The id is cleared so Transaction_Begin issues a fresh one, and the outer
                        ' Catch then rolls back this transaction rather than the earlier one.
                        sTransaction = ""
                        If dbAccess.Transaction_Begin(sTransaction) Then
                            dbAccess.Boxes_DeleteAll(False)
                        End If
                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString)
                    Finally
                        ' The commit runs in Finally, so it happens even when Boxes_DeleteAll
                        ' throws.
                        dbAccess.Transaction_Commit(sTransaction)
                    End Try
                    RefreshDisplay(False, False, True, True)
                End If
            End If

        Catch ex As Exception
            ' Rolls back whichever transaction id sTransaction holds when the exception occurs.
            dbAccess.Transaction_Rollback(sTransaction)
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub mnuBoxContextRemoveIgnore_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextRemoveIgnore.Click

        Dim allGood As Boolean
        Dim sMacNum As String = ""
        Dim sDevName As String = ""
        Dim sBoxName As String = ""
        Dim allowBox As Boolean
        Dim isSample As Boolean
        Dim allowRefresh As Boolean
        Dim result As MsgBoxResult
        Dim ldata As dbIgnoreList
        Dim sTransaction As String = ""
        Dim cleanupFlags As VoipDataAccess.DataSupport.DataCleanupFlags = Nothing

        Try

            ' The tree label is used only for the confirmation prompt. The name stored in the
            ' ignore list is read from the database.
            allowBox = GetSelectedBoxInfo(sMacNum, sBoxName)

            If allowBox Then

                ' The prompt names the Ignore List under the Device menu as the only way to detect
                ' this device again.
                result = MsgBox("Remove the device '" & sBoxName & "' and ignore it during all future scans?" & vbCrLf & vbCrLf & _
                                "Note:  To re-detect an ignored device, delete it from the 'Ignore List' located under the 'Device' menu.", _
                                MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Critical, "Remove And Ignore")
                If result <> MsgBoxResult.Yes Then Exit Sub

                allGood = True
                Me.Cursor = Cursors.WaitCursor
                isSample = VoipDeviceInfo.DeviceInfo.IsSampleDevice(sMacNum)

                sDevName = dbAccess.Boxes_GetName(sMacNum)

                If Not dbAccess.Transaction_Begin(sTransaction) Then
                    allGood = False
                Else
                    If allGood Then
                        If Not isSample Then
                            If Not dbAccess.Boxes_SetIgnored(sMacNum) Then
                                allGood = False
                            End If
                        Else
                            If allGood AndAlso Not dbAccess.Boxes_Delete(sMacNum) Then
                                allGood = False
                            End If
                            If allGood AndAlso Not dbAccess.Devices_RemoveDataGlobal(sMacNum, cleanupFlags) Then
                                allGood = False
                            End If
                            If allGood AndAlso cleanupFlags IsNot Nothing AndAlso cleanupFlags.SecurityChanged Then
                                If Not dbAccess.Security_Synchronize("", True) Then
                                    allGood = True
                                End If
                            End If
                        End If
                    End If

                    ' Only real devices go on the ignore list, because sample devices were deleted
                    ' above. The entry is written inside the same transaction, so a failure here
                    ' also undoes the ignore flag.
                    If allGood AndAlso Not isSample Then
                        ldata = New dbIgnoreList()
                        ldata.MacNum = sMacNum
                        ldata.BoxName = sDevName
                        If Not dbAccess.IgnoreList_AddEdit(ldata) Then
                            allGood = False
                        End If
                    End If

                    If allGood Then
                        allGood = dbAccess.Transaction_Commit()
                    Else
                        dbAccess.Transaction_Rollback()
                    End If
                End If

                If Not allGood Then
                    Me.Cursor = Cursors.Default
                    MsgBox("The selected device could not be removed at this time.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                           "Data Error")
                    Exit Sub
                End If

                m_IgnoreClicks = True
                allowRefresh = RemoveBoxNode(sMacNum)
                m_IgnoreClicks = False

                If allowRefresh Then
                    If isSample Then
                        RefreshDisplay(False, True, True, True)
                    Else
                        RefreshDisplay(False, False, True, True)
                    End If
                Else
                    RefreshDisplay(True, True, True, True)
                End If

                If dbAccess.Boxes_GetNumWorking() = 0 AndAlso treeHW.GetNodeCount(True) = 0 Then
                    Try
                        sTransaction = ""
                        If dbAccess.Transaction_Begin(sTransaction) Then
                            dbAccess.Boxes_DeleteAll(False)
                        End If
                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString)
                    Finally
                        dbAccess.Transaction_Commit(sTransaction)
                    End Try
                    RefreshDisplay(False, False, True, True)
                End If
            End If

        Catch ex As Exception
            dbAccess.Transaction_Rollback(sTransaction)
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub mnuBoxContextReplace_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim sMacNum As String = ""
        Dim sDevName As String = ""
        Dim allowBox As Boolean
        Dim allowReplace As Boolean
        Dim dboxItem As dbBox = Nothing
        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then

                allowBox = GetSelectedBoxInfo(sMacNum, sDevName)
                RefreshDisplay(False, False, False, True)

                If allowBox Then
                    Me.Cursor = Cursors.WaitCursor

                    ' Replacement is offered only for boxes whose scan state is 4. A failed lookup
                    ' also refuses it.
                    If dbAccess.Boxes_GetItem(dboxItem, sMacNum) AndAlso dboxItem.ScanState = 4 Then
                        allowReplace = True
                    End If

                    If allowReplace Then
                        PerformReplaceDevices(sMacNum)
                    Else
                        MsgBox("The selected device cannot be replaced at this time.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                               "Replacement Not Allowed")
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub mnuBoxContextShutdown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextShutdown.Click

        Dim sMacNum As String = ""
        Dim sDevName As String = ""
        Dim iPos As Integer
        Dim dboxItem As dbBox = Nothing
        Dim allowBox As Boolean
        Dim allowShutdown As Boolean
        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then

                allowBox = GetSelectedBoxInfo(sMacNum, sDevName)
                RefreshDisplay(False, False, False, True)

                If allowBox Then

                    Me.Cursor = Cursors.WaitCursor

                    If VoipDeviceInfo.DeviceInfo.IsSampleDevice(sMacNum) Then
                        Me.Cursor = Cursors.Default
                        MsgBox("This device is a sample device and cannot be shut down.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                               "Shutdown Not Allowed")
                        Exit Sub
                    End If

                    iPos = dbAccess.Boxes_GetDeviceType(sMacNum)

                    If Not DEVINFO(iPos).AllowShutdown Then
                        Me.Cursor = Cursors.Default
                        MsgBox("This device cannot be shut down by the tool.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                               "Shutdown Not Allowed")
                        Exit Sub
                    End If

                    Dim listMacs As New HashSet(Of String)
                    listMacs.Add(sMacNum)
                    If Not VerifyDevices(VoipDeviceInfo.DeviceEnums.VerifyTypes.NortelStation, listMacs) Then Exit Sub

                    Me.Cursor = Cursors.WaitCursor

                    ' Shutdown requires a scan state that allows a command shell, then
                    ' verification, then an explicit confirmation, in that order.
                    If dbAccess.Boxes_GetItem(dboxItem, sMacNum) AndAlso VoipDeviceInfo.DeviceInfo. _
                            StateAllowsCommandShell(dboxItem.ScanState) Then
                        allowShutdown = True
                    End If

                    If dboxItem Is Nothing Or Not allowShutdown Then
                        Me.Cursor = Cursors.Default
                        MsgBox("This device cannot be shut down at this time.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                               "Shutdown Error")
                        Exit Sub
                    End If

                    If Not dboxItem.WasVerified Then
                        Me.Cursor = Cursors.Default
                        MsgBox("This device requires verification before being shut down.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                               "Verification Required")
                        Exit Sub
                    End If

                    Me.Cursor = Cursors.Default
                    ' The confirmation defaults to No, and only a Yes answer reaches the shutdown
                    ' form.
                    If MsgBox("Are you sure you want to shut down '" & sDevName & "'?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + _
                            MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Critical, "Confirm Shutdown") <> MsgBoxResult.Yes Then _
                            Exit Sub

                    Dim newform As New frmShutdown
                    newform.MacNum = sMacNum
                    ' The form is shown with this window as its owner, so it stays on top of the
                    ' main window.
                    newform.ShowDialog(Me)
                    newform.Dispose()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub mnuBoxContextReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextReset.Click

        Try
            ' The context-menu entry reuses the main-menu handler with the same sender and
            ' arguments. Its exceptions are only logged.
            mnuResetSingle_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuBoxContextScan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextScan.Click

        Try
            ' Same delegation as above, for a scan of the single selected device.
            mnuScanSingle_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuBoxContextUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextUpdate.Click

        Try
            ' Same delegation as above, for an update of the single selected device.
            mnuUpdateSingle_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuBoxContextVerify_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextVerify.Click

        Try
            ' Same delegation as above, for verification of the single selected device.
            mnuVerifySingle_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuBoxContextViewFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextViewFiles.Click

        Dim sDevName As String = ""
        Dim sMacNum As String = ""
        Dim sDevDir As String
        Dim allowFiles As Boolean
        Dim allowBox As Boolean

        Try

            allowBox = GetSelectedBoxInfo(sMacNum, sDevName)

            If allowBox Then
                ' A blank path fails the Len check and is not passed to Directory.Exists. Without
                ' a directory, the user is told there are no cached files.
                sDevDir = DataFiles.GetDeviceDataDir(PATH_DATA, sMacNum)
                If Len(sDevDir) > 0 AndAlso Directory.Exists(sDevDir) Then allowFiles = True

                If Not allowFiles Then
                    MsgBox("There are no cached files present for this device.", MsgBoxStyle.Information + _
                           MsgBoxStyle.OkOnly, "Files Not Present")
                    Exit Sub
                End If

                Dim procView As New System.Diagnostics.Process
                ' Explorer is started with the directory path as its argument, which opens that
                ' folder.
                procView.StartInfo.FileName = "explorer.exe"
                procView.StartInfo.Arguments = sDevDir
                procView.Start()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' Unlike the other handlers, this one reports the exception message to the user as
            ' well as logging it.
            MsgBox("Error:  Cached files cannot be viewed for this device" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation + _
                   MsgBoxStyle.OkOnly, "File Error")
        End Try

    End Sub

    Private Sub mnuChannelMode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuChannelMode.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Me.Cursor = Cursors.WaitCursor
                Dim newform As New frmSetChannelMode
                newform.ShowDialog()
                newform.Dispose()
                ' The refresh here comes after Dispose, which reverses the order used in the
                ' assign handlers.
                RefreshDisplay(False, False, False, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub mnuCIDRinging_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCIDRinging.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Me.Cursor = Cursors.WaitCursor
                Dim newform As New frmCIDRinging
                newform.ShowDialog()
                newform.Dispose()
                RefreshDisplay(False, False, False, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub mnuClearDNS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuClearDNS.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                RefreshDisplay(False, False, False, True)

                ' The clear-DNS form opens only after the devices pass verification. A failed
                ' verification leaves the dialog unopened.
                If VerifyDevices(VoipDeviceInfo.DeviceEnums.VerifyTypes.ServerNT40) Then
                    Me.Cursor = Cursors.WaitCursor
                    Dim newform As New frmClearDNS
                    newform.ShowDialog()
                    newform.Dispose()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

End Class
