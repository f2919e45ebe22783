Imports System.IO
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Partial Friend Class frmMaine
    Inherits Form

    ''' <summary>
    ''' Saves the open page, then shows the fallback assignment form modally and applies the light
    ''' refresh, where only the last of RefreshDisplay's four flags is True. Nothing opens when
    ''' SaveCurrentFormData returns False and reports no saved changes.
    ''' </summary>
    Private Sub mnuAssignFallback_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAssignFallback.Click

        Dim chgsSaved As Boolean

        Try

            ' Or evaluates both operands left to right, so SaveCurrentFormData always runs and the
            ' ByRef chgsSaved it sets is read afterwards. The dialog opens if the call returns
            ' True or it reports saved changes.
            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                ' The wait cursor is set before the form is constructed, so any delay in building
                ' it shows as busy. The Finally below puts the default cursor back on every path.
                Me.Cursor = Cursors.WaitCursor
                Dim newform As New frmAssignFallback
                newform.ShowDialog()
                ' The light refresh runs every time the dialog closes, whatever the user did in
                ' it, and before the form is disposed.
                RefreshDisplay(False, False, False, True)
                ' A form shown with ShowDialog is not disposed when it closes, so Dispose releases
                ' it here once the refresh is done.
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

    ''' <summary>
    ''' Assigns IP addresses across all devices. It saves the page and applies a light refresh.
    ''' VerifyDevices must then pass for AssignIPAll before frmAssignIP opens in its all-devices
    ''' mode.
    ''' </summary>
    Private Sub mnuAssignIP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAssignIP.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                ' The light refresh runs before verification, so it happens even when
                ' VerifyDevices returns False and no form opens.
                RefreshDisplay(False, False, False, True)
                If VerifyDevices(VoipDeviceInfo.DeviceEnums.VerifyTypes.AssignIPAll) Then
                    Me.Cursor = Cursors.WaitCursor
                    Dim newform As New frmAssignIP
                    ' SetAssignByAll is called before ShowDialog so the form starts in its
                    ' all-devices mode. The context-menu handler calls SetAssignByMac with one MAC
                    ' instead.
                    newform.SetAssignByAll()
                    newform.ShowDialog()
                    ' The wider refresh runs only when the form reports an assignment attempt.
                    ' Otherwise the earlier light refresh is enough.
                    If newform.TriedAssign = True Then
                        RefreshDisplay(False, True, True, True)
                    End If
                    ' Dispose comes only after TriedAssign has been read, because that property is
                    ' read from the form object.
                    newform.Dispose()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Opens the name assignment form after saving the open page. The form's AnyAssigned result
    ''' then decides how deep the refresh goes.
    ''' </summary>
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
                ' The form is disposed only after AnyAssigned has been read and the matching
                ' refresh has run.
                newform.Dispose()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same save, show, light refresh and dispose sequence as the fallback handler,
    ''' here for the network assignment form.
    ''' </summary>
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

    ''' <summary>
    ''' Assigns an IP address to the single box selected in the tree. The checks run in this order:
    ''' save the page, read the selection, reject sample devices, reject fixed-network device types,
    ''' verify the one MAC, then require a readable scan state that allows assignment and a verified
    ''' flag. Each refusal shows its own message and leaves the handler.
    ''' </summary>
    Private Sub mnuBoxContextAssignIP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextAssignIP.Click

        ' Both strings start empty and are filled by GetSelectedBoxInfo. The MAC is used by every
        ' later step, and the name is not used in this handler.
        Dim sMacNum As String = ""
        Dim sDevName As String = ""
        Dim iPos As Integer
        ' Holds the scan state read by Boxes_GetScanState. It is meaningful only when that call
        ' returned True.
        Dim iVerState As Integer
        ' Holds the verified flag read by Boxes_GetVerifiedState. It keeps its default False if
        ' that call is never reached.
        Dim iVerify As Boolean
        ' Becomes True only when all three database checks in the AndAlso chain below succeed.
        Dim allowVerified As Boolean
        Dim chgsSaved As Boolean
        ' Holds the result of GetSelectedBoxInfo. When it is False, nothing happens beyond the
        ' save and the light refresh.
        Dim allowBox As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then

                ' The selection is captured before the refresh runs, and that captured MAC is the
                ' one every later step acts on.
                allowBox = GetSelectedBoxInfo(sMacNum, sDevName)
                RefreshDisplay(False, False, False, True)

                ' With no usable selection, the handler ends silently after the refresh.
                If allowBox Then

                    ' Sample devices are rejected before the device type lookup, so their MACs
                    ' never index DEVINFO.
                    If VoipDeviceInfo.DeviceInfo.IsSampleDevice(sMacNum) Then
                        ' No cursor reset is needed on this exit, because the wait cursor is not
                        ' set until after verification.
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
                        ' This handler has no Finally block to restore the cursor, so each refusal
                        ' from here on resets it before showing its message.
                        Me.Cursor = Cursors.Default
                        MsgBox("The selected device cannot be assigned an IP address.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                               "Assignment Not Allowed")
                        Exit Sub
                    End If

                    ' A single-MAC set limits verification to the selected device.
                    Dim listMacs As New HashSet(Of String)
                    listMacs.Add(sMacNum)
                    ' When VerifyDevices returns False for this one-MAC set, the handler ends
                    ' without a message of its own.
                    If Not VerifyDevices(VoipDeviceInfo.DeviceEnums.VerifyTypes.AssignIPSelected, listMacs) Then Exit Sub

                    ' The wait cursor covers only the three database reads below. Every exit after
                    ' this point resets it explicitly.
                    Me.Cursor = Cursors.WaitCursor

                    ' AndAlso stops at the first failure, so iVerify is only filled in when the
                    ' scan state was read and allows assignment. Otherwise allowVerified stays
                    ' False and iVerify is never tested.
                    If dbAccess.Boxes_GetScanState(sMacNum, iVerState) AndAlso VoipDeviceInfo.DeviceInfo. _
                            StateAllowsAssignIP(iVerState) AndAlso dbAccess.Boxes_GetVerifiedState(sMacNum, iVerify) Then
                        allowVerified = True
                    End If

                    ' A False allowVerified covers three cases: the scan state could not be read,
                    ' the state does not allow assignment, or the verified flag could not be read.
                    ' All three get the same message.
                    If Not allowVerified Then
                        Me.Cursor = Cursors.Default
                        MsgBox("The selected device cannot be assigned an IP address at this time.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                               "Assignment Error")
                        Exit Sub
                    End If

                    ' This point is reached only when the verified flag was actually read. A False
                    ' flag means the device must be verified before it gets an address.
                    If Not iVerify Then
                        Me.Cursor = Cursors.Default
                        MsgBox("The selected device requires verification before assigning it an address.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                               "Verification Required")
                        Exit Sub
                    End If

                    ' The cursor is reset before the modal form opens, so the dialog does not show
                    ' a wait cursor.
                    Me.Cursor = Cursors.Default

                    ' SetAssignByMac restricts the form to the one MAC that passed every check
                    ' above.
                    Dim newform As New frmAssignIP
                    newform.SetAssignByMac(sMacNum)
                    newform.ShowDialog()

                    ' Here Dispose runs before the refresh. The all-devices handler does the
                    ' reverse, because it must read TriedAssign from the form first.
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

    ''' <summary>
    ''' Programs firmware into the single selected box. The gates run in this order: save the page,
    ''' read the selection, reject samples, require a device type that allows firmware programming,
    ''' verify the MAC, require a readable record whose scan state allows firmware, then require
    ''' verification unless the replaced-device exception applies.
    ''' </summary>
    Private Sub mnuBoxContextFirmware_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextFirmware.Click

        Dim sMacNum As String = ""
        Dim sDevName As String = ""
        Dim iPos As Integer
        ' Starts as Nothing so the later Is Nothing test can tell whether Boxes_GetItem filled it
        ' in.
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
                    ' The wait cursor is set before the sample check here, unlike in the IP
                    ' handler. That is why the sample branch resets the cursor before showing its
                    ' message.
                    Me.Cursor = Cursors.WaitCursor

                    If VoipDeviceInfo.DeviceInfo.IsSampleDevice(sMacNum) Then
                        Me.Cursor = Cursors.Default
                        MsgBox("This device is a sample device and cannot be programmed.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                               "Programming Not Allowed")
                        Exit Sub
                    End If

                    iPos = dbAccess.Boxes_GetDeviceType(sMacNum)

                    ' The DEVINFO entry for this device type carries AllowProgramFirmware. Types
                    ' that disallow it stop here, before any verification runs.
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
                    If Not VerifyDevices(VoipDeviceInfo.DeviceEnums.VerifyTypes.FirmwareSelected, listMacs) Then Exit Sub

                    Me.Cursor = Cursors.WaitCursor

                    ' Because of AndAlso, StateAllowsFirmware is called only after Boxes_GetItem
                    ' succeeded. dboxItem.ScanState is therefore read only from a filled record.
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

                    ' All gates have passed at this point. The cursor returns to default before
                    ' the modal firmware form opens.
                    Me.Cursor = Cursors.Default

                    Dim newform As New frmFirmware
                    ' ShowReplace is turned off for this single-device entry. PerformReset sets
                    ' the same-named property to True on frmReset.
                    newform.ShowReplace = False
                    newform.AllowedMacs = listMacs
                    ' This form is shown without an owner window. Most of the main-menu handlers
                    ' further down pass Me to ShowDialog.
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

    ''' <summary>
    ''' Opens recovery for the single selected box, provided it is not a sample and its stored state
    ''' calls for recovery. No cursor change or refresh is made here.
    ''' </summary>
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

                ' A failed Boxes_GetItem also ends up here, so a read error shows the same "not
                ' required" message as a device that needs no recovery.
                If Not allowRec Then
                    MsgBox("The selected device is not in a state that requires recovery.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                           "Recovery Not Required")
                    Exit Sub
                End If

                Dim newform As New frmRecovery
                ' SingleMac limits frmRecovery to this box. The main-menu Recovery handler opens
                ' the form without it and reads ChangesMade afterwards.
                newform.SingleMac = sMacNum
                newform.ShowDialog()

                ' No refresh follows recovery started from the context menu.
                newform.Dispose()

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Removes the selected box after a confirmation. Real devices are flagged as ignored, while
    ''' sample devices are deleted together with their global data, all inside one transaction. The
    ''' tree node is then removed and the display refreshed, and if no boxes remain, every box
    ''' record is cleared.
    ''' </summary>
    Private Sub mnuBoxContextRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextRemove.Click

        ' Tracks success through every step. Once it is False, each later step is skipped and the
        ' transaction is rolled back instead of committed.
        Dim allGood As Boolean
        Dim sMacNum As String = ""
        Dim sDevName As String = ""
        Dim allowBox As Boolean
        Dim isSample As Boolean
        Dim allowRefresh As Boolean
        Dim result As MsgBoxResult
        ' Holds the transaction id filled in by Transaction_Begin, which the outer Catch uses for
        ' its rollback. It is reset to empty before the second, clean-up transaction starts.
        Dim sTransaction As String = ""
        ' Filled by Devices_RemoveDataGlobal, which runs for sample devices only. For real devices
        ' it stays Nothing, and the security step is skipped.
        Dim cleanupFlags As VoipDataAccess.DataSupport.DataCleanupFlags = Nothing

        Try

            ' sDevName here is whatever GetSelectedBoxInfo returns, and it is used only in the
            ' confirmation text.
            allowBox = GetSelectedBoxInfo(sMacNum, sDevName)

            If allowBox Then

                ' DefaultButton2 makes No the default, so pressing Enter does not remove the
                ' device.
                result = MsgBox("Remove the device '" & sDevName & "' from the current scan results?", MsgBoxStyle.Question + _
                              MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Critical, "Remove Device")
                If result <> MsgBoxResult.Yes Then Exit Sub

                allGood = True
                ' The wait cursor starts only after the user confirms, and the outer Finally
                ' resets it on every path.
                Me.Cursor = Cursors.WaitCursor
                ' Sample status is read once. It decides both the database path and which refresh
                ' runs after the node is removed.
                isSample = VoipDeviceInfo.DeviceInfo.IsSampleDevice(sMacNum)

                ' Everything from here to the commit runs in one transaction. Any failed step
                ' rolls all of it back, so the box row and its global data never end up
                ' half-removed.
                If Not dbAccess.Transaction_Begin(sTransaction) Then
                    ' When Begin fails, neither commit nor rollback is called, and the error
                    ' message below is shown.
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
                            ' Each sample step is guarded by allGood. For example, a failed
                            ' Boxes_Delete leaves allGood False, so the data cleanup and the
                            ' security resync are both skipped.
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
                                    allGood = False
                                End If
                            End If
                        End If
                    End If

                    If allGood Then
                        ' The commit result replaces allGood, so a failed commit still shows the
                        ' error and skips the tree update.
                        allGood = dbAccess.Transaction_Commit()
                    Else
                        ' The rollback's own result is not checked. allGood is already False, so
                        ' the error message follows.
                        dbAccess.Transaction_Rollback()
                    End If
                End If

                ' This one message covers a failed Begin, any failed step and a failed commit
                ' alike.
                If Not allGood Then
                    Me.Cursor = Cursors.Default
                    MsgBox("The selected device could not be removed at this time.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                           "Data Error")
                    Exit Sub
                End If

                ' The flag is raised only while the tree node is removed. The outer Finally clears
                ' it again, so an exception inside RemoveBoxNode cannot leave it set.
                m_IgnoreClicks = True
                ' RemoveBoxNode's result decides between a targeted refresh and a full rebuild of
                ' the display.
                allowRefresh = RemoveBoxNode(sMacNum)
                m_IgnoreClicks = False

                ' If the node could not be removed cleanly, the full refresh with every flag True
                ' rebuilds the display instead.
                If allowRefresh Then
                    ' Sample devices also get the second flag, which matches the extra data
                    ' deleted for them. A real device that was only flagged as ignored gets just
                    ' the last two flags.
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
                    ' This runs after the records are cleared, with the same flags as the refresh
                    ' used for real devices above.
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

    ''' <summary>
    ''' Uses the same transaction, node removal and empty-tree cleanup as the plain remove handler.
    ''' In addition, a real device is written to the ignore list inside that transaction, which the
    ''' confirmation prompt presents as ignoring it in future scans.
    ''' </summary>
    Private Sub mnuBoxContextRemoveIgnore_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextRemoveIgnore.Click

        Dim allGood As Boolean
        Dim sMacNum As String = ""
        Dim sDevName As String = ""
        Dim sBoxName As String = ""
        Dim allowBox As Boolean
        Dim isSample As Boolean
        Dim allowRefresh As Boolean
        Dim result As MsgBoxResult
        ' Built only for real devices, and only after the removal steps inside the transaction
        ' have succeeded.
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

                ' From Begin through to the commit, this follows the plain remove handler step for
                ' step. The only addition is the ignore-list write below.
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
                                    allGood = False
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
                        ' MacNum comes from the tree selection, while BoxName comes from the name
                        ' read out of the database before the transaction.
                        ldata.BoxName = sDevName
                        If Not dbAccess.IgnoreList_AddEdit(ldata) Then
                            allGood = False
                        End If
                    End If

                    If allGood Then
                        ' As in the plain remove handler, the commit result becomes the final
                        ' success flag.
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

                ' The node removal and the choice of refresh here are the same as in the plain
                ' remove handler.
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

                ' Uses the same empty-tree cleanup as the plain remove handler. A fresh
                ' transaction deletes every box record once none are working and the tree has no
                ' nodes left.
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

    ''' <summary>
    ''' Saves the page, reads the selection and hands the MAC to PerformReplaceDevices when the box
    ''' passes the scan state test. The main-menu Replace passes an empty string instead.
    ''' </summary>
    Private Sub mnuBoxContextReplace_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextReplace.Click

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
                    ' Unlike the other box commands, no sample-device or device-type check runs
                    ' before the scan state test.
                    Me.Cursor = Cursors.WaitCursor

                    ' Replacement is offered only for boxes whose scan state is 4. A failed lookup
                    ' also refuses it.
                    If dbAccess.Boxes_GetItem(dboxItem, sMacNum) AndAlso dboxItem.ScanState = 4 Then
                        allowReplace = True
                    End If

                    If allowReplace Then
                        PerformReplaceDevices(sMacNum)
                    Else
                        ' The same message covers a failed Boxes_GetItem read and any scan state
                        ' other than 4.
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

    ''' <summary>
    ''' Shuts down the selected box through frmShutdown after a series of gates. The box must not be
    ''' a sample, its device type must allow shutdown, verification must pass for this MAC, the
    ''' record must be readable and in a state that allows a command shell, the device must be
    ''' verified, and the user must answer Yes.
    ''' </summary>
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

                    ' The DEVINFO entry for this device type decides AllowShutdown. Types that
                    ' refuse it never reach verification.
                    If Not DEVINFO(iPos).AllowShutdown Then
                        Me.Cursor = Cursors.Default
                        MsgBox("This device cannot be shut down by the tool.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                               "Shutdown Not Allowed")
                        Exit Sub
                    End If

                    Dim listMacs As New HashSet(Of String)
                    listMacs.Add(sMacNum)
                    ' VerifyDevices is asked to run the ShutdownDevice check for this one MAC
                    ' only.
                    If Not VerifyDevices(VoipDeviceInfo.DeviceEnums.VerifyTypes.ShutdownDevice, listMacs) Then Exit Sub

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

                    ' Unlike firmware programming, there is no exception for replaced devices
                    ' here: any unverified box is refused.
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
                    ' MacNum tells frmShutdown which single device to act on.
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

    ''' <summary>
    ''' The called handler reads the tree selection itself. With no selection it shows the "Select a
    ''' device" message, and otherwise it runs PerformReset with a one-MAC ResetSelected set.
    ''' </summary>
    Private Sub mnuBoxContextReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextReset.Click

        Try
            ' The context-menu entry reuses the main-menu handler with the same sender and
            ' arguments. Its exceptions are only logged.
            mnuResetSingle_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' With no selected box, mnuScanSingle_Click shows the "Select a device" message. Otherwise it
    ''' passes a one-MAC set to PerformScan.
    ''' </summary>
    Private Sub mnuBoxContextScan_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextScan.Click

        Try
            ' Same delegation as above, for a scan of the single selected device.
            mnuScanSingle_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' mnuUpdateSingle_Click builds a one-MAC set and sends it as UpdateSelected through
    ''' UpdateFromMenu.
    ''' </summary>
    Private Sub mnuBoxContextUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextUpdate.Click

        Try
            ' Same delegation as above, for an update of the single selected device.
            mnuUpdateSingle_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' mnuVerifySingle_Click saves the page first, then verifies only the selected MAC and applies
    ''' a refresh with the last two flags set.
    ''' </summary>
    Private Sub mnuBoxContextVerify_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBoxContextVerify.Click

        Try
            ' Same delegation as above, for verification of the single selected device.
            mnuVerifySingle_Click(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the selected box's cached-data folder in Explorer when that folder exists. Otherwise
    ''' it tells the user that no files are cached.
    ''' </summary>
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

                ' Explorer runs as a separate process, and the handler does not wait for it.
                Dim procView As New System.Diagnostics.Process
                ' Explorer is started with the directory path as its argument, which opens that
                ' folder.
                procView.StartInfo.FileName = "explorer.exe"
                procView.StartInfo.Arguments = sDevDir
                ' If Explorer cannot be started, Start throws, and the Catch below shows the user
                ' the error text.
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

    ''' <summary>
    ''' Opens the channel mode form after saving the page, then applies the light refresh.
    ''' </summary>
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

    ''' <summary>
    ''' Uses the same dispose-then-refresh order as the channel mode handler, here for
    ''' frmCIDRinging.
    ''' </summary>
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

    ''' <summary>
    ''' Runs the ClearDNS verification over all devices before opening the form. Unlike most
    ''' handlers, no refresh follows the dialog.
    ''' </summary>
    Private Sub mnuClearDNS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuClearDNS.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                RefreshDisplay(False, False, False, True)

                ' The clear-DNS form opens only after the devices pass verification. A failed
                ' verification leaves the dialog unopened.
                If VerifyDevices(VoipDeviceInfo.DeviceEnums.VerifyTypes.ClearDNS) Then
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


    ''' <summary>
    ''' Saves the open page, shows DialogForm and disposes it. Used by the menu items that only open
    ''' a form working on the stored data; the display is refreshed afterwards as RefreshDisplay's
    ''' flags ask. Returns False when the page could not be saved and the form was not shown.
    ''' </summary>
    Private Function ShowMenuDialog(ByVal DialogForm As Form, ByVal RebuildTree As Boolean) As Boolean

        Dim chgsSaved As Boolean

        Try

            ' The caller builds DialogForm and hands it over. The Finally disposes it on every
            ' path, including when the save fails and the form is never shown, so callers must not
            ' use the form after this call.
            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Me.Cursor = Cursors.WaitCursor
                ' Passing Me makes the main window the owner of the dialog.
                DialogForm.ShowDialog(Me)
                Me.Cursor = Cursors.Default
                ' RebuildTree feeds both the second and the third flag. True gives a refresh with
                ' flags two to four set, and False gives the light refresh.
                RefreshDisplay(False, RebuildTree, RebuildTree, True)
                ' A True result tells callers such as Options, Protocol Settings and the
                ' secure-communication entries that the dialog was actually shown, so they run
                ' their follow-up refreshes.
                Return True
            End If
            Return False

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' An exception counts as "not shown", so callers skip their follow-up steps.
            Return False
        Finally
            DialogForm.Dispose()
            Me.Cursor = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Shows the About box with no save step and no refresh.
    ''' </summary>
    Private Sub mnuAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAbout.Click

        Try
            Dim newform As New frmAbout
            newform.ShowDialog(Me)
            newform.Dispose()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' No cursor change or RefreshDisplay call happens here. AnyAdded only marks the job as needing
    ''' a save.
    ''' </summary>
    Private Sub mnuAddSampleDevices_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAddSampleDevices.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Dim newform As New frmAddSampleDevices
                newform.ShowDialog(Me)
                ' The form rebuilds the tree itself after adding devices
                If newform.AnyAdded Then SetSaveRequired(True)
                newform.Dispose()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Runs CheckForAllConflicts with this window as its owner, then always applies the refresh
    ''' with flags two to four, whatever the check found.
    ''' </summary>
    Private Sub mnuAllConflicts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAllConflicts.Click

        Dim chgsSaved As Boolean
        Dim AnyFound As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Me.Cursor = Cursors.WaitCursor
                CheckForAllConflicts(Me, False, True, AnyFound)
                RefreshDisplay(False, True, True, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' AnyCodesAssigned picks the refresh: flags two to four when codes changed, the light refresh
    ''' otherwise. As in the name assignment handler, the cursor is reset before the refresh.
    ''' </summary>
    Private Sub mnuAssignDialCodes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAssignDialCodes.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Me.Cursor = Cursors.WaitCursor
                Dim newform As New frmAssignDialCodes
                newform.ShowDialog(Me)
                Me.Cursor = Cursors.Default
                If newform.AnyCodesAssigned Then
                    RefreshDisplay(False, True, True, True)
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

    Private Sub mnuClearFileCache_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuClearFileCache.Click

        Try
            ' False asks ShowMenuDialog for the light refresh only. The same pattern repeats for
            ' the other entries that just show a form.
            ShowMenuDialog(New frmClearCache, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuClose.Click

        Try
            ' Closing the snapshot leaves an empty job, after the usual offers to save
            PerformNewFile(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuCodeTranslation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCodeTranslation.Click

        Try
            ShowMenuDialog(New frmCodeTranslation, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuControlGroups_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuControlGroups.Click

        Try
            ShowMenuDialog(New frmControlGroups, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Verification runs before ShowMenuDialog here, so it comes before the page save. The other
    ''' verify-gated entries do it the other way round.
    ''' </summary>
    Private Sub mnuCSR_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCSR.Click

        Try
            If VerifyDevices(VoipDeviceInfo.DeviceEnums.VerifyTypes.CSR_All) Then
                ShowMenuDialog(New frmCSR, False)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' When the cleanup form reports removals, the job is marked as needing a save and the refresh
    ''' with all four flags runs. Otherwise only the light refresh runs.
    ''' </summary>
    Private Sub mnuDeviceCleanup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDeviceCleanup.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Dim newform As New frmDeviceCleanup
                newform.ShowDialog(Me)
                If newform.AnyRemoved Then
                    SetSaveRequired(True)
                    RefreshDisplay(True, True, True, True)
                Else
                    RefreshDisplay(False, False, False, True)
                End If
                newform.Dispose()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuDialCodeConflicts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDialCodeConflicts.Click

        Dim chgsSaved As Boolean
        Dim DoScan As Boolean
        Dim ConflictItem As List(Of dbCodeItem) = Nothing

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Me.Cursor = Cursors.WaitCursor
                ' A False result is passed to the form as HadDetectError = True. ConflictItem is
                ' handed over as it came back and stays Nothing if the call never filled it.
                DoScan = dbAccess.DialCodes_GetAllConflicts(ConflictItem)
                Dim newform As New frmCodeErrors() With {.ErrorType = frmCodeErrors.CodeErrorTypes.AllConflicts,
                                                         .InvalidCodes = ConflictItem,
                                                         .HadDetectError = (DoScan = False)}
                ' The wait cursor covers only the conflict search and the form's construction.
                Me.Cursor = Cursors.Default
                newform.ShowDialog(Me)
                ' Only a form that cleared at least one conflict triggers a refresh. Otherwise the
                ' display is left as it is.
                If newform.AnyCleared Then RefreshDisplay(False, True, True, True)
                newform.Dispose()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' LengthChanged picks the refresh depth. FoundConflicts is read afterwards and, when True,
    ''' calls SetConflictsExist(True).
    ''' </summary>
    Private Sub mnuDialCodeLength_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDialCodeLength.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Dim newform As New frmDialCodeLength
                newform.ShowDialog(Me)
                If newform.LengthChanged Then
                    RefreshDisplay(False, True, True, True)
                Else
                    RefreshDisplay(False, False, False, True)
                End If
                ' Both properties are read before Dispose. A False FoundConflicts leaves the
                ' existing conflicts state untouched.
                If newform.FoundConflicts Then SetConflictsExist(True)
                newform.Dispose()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same flow as the dial-code conflicts handler, but the search checks every code
    ''' against CURRENT_CODE_LENGTH and the form opens in its CodeLengths mode.
    ''' </summary>
    Private Sub mnuDialCodeLengthConflicts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDialCodeLengthConflicts.Click

        Dim chgsSaved As Boolean
        Dim DoScan As Boolean
        Dim ConflictItem As List(Of dbCodeItem) = Nothing

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Me.Cursor = Cursors.WaitCursor
                DoScan = dbAccess.DialCodes_CheckLengths(CURRENT_CODE_LENGTH, ConflictItem)
                Dim newform As New frmCodeErrors() With {.ErrorType = frmCodeErrors.CodeErrorTypes.CodeLengths,
                                                         .InvalidCodes = ConflictItem,
                                                         .HadDetectError = (DoScan = False)}
                Me.Cursor = Cursors.Default
                newform.ShowDialog(Me)
                If newform.AnyCleared Then RefreshDisplay(False, True, True, True)
                newform.Dispose()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' AnyChanged picks between the refresh with flags two to four and the light refresh.
    ''' </summary>
    Private Sub mnuEncryption_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEncryption.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Dim newform As New frmEncryptComms
                newform.ShowDialog(Me)
                If newform.AnyChanged Then
                    RefreshDisplay(False, True, True, True)
                Else
                    RefreshDisplay(False, False, False, True)
                End If
                newform.Dispose()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExit.Click

        Try
            ' FormClosing offers to save before the window closes
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Saves the page, asks for a CSV path and writes the export through clsFileWriter. Only a
    ''' False result from the writer is reported to the user.
    ''' </summary>
    Private Sub mnuExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExport.Click

        Dim chgsSaved As Boolean
        Dim Exported As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                SFD1.Title = "Export to CSV File"
                SFD1.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"
                SFD1.DefaultExt = "csv"
                SFD1.OverwritePrompt = True
                ' FileName is cleared so each export starts with an empty name in the dialog.
                SFD1.FileName = ""
                SFD1.InitialDirectory = GetFilePathFromReg(REG_KEY_SNAP_PATH, PATH_DOCS)
                ' Cancelling the file dialog leaves the handler with no message.
                If SFD1.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub

                Me.Cursor = Cursors.WaitCursor
                Dim Writer As New clsFileWriter
                Exported = Writer.ExportToCSVFile(SFD1.FileName)
                ' The cursor returns to default before any error message. The Finally repeats this
                ' for the exception path.
                Me.Cursor = Cursors.Default

                If Not Exported Then
                    MsgBox("The device information could not be exported to the file.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                           "Export Error")
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub mnuFeatureDefs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFeatureDefs.Click

        Try
            ' MacNum is set to String.Empty before the form is shown, and True asks for the
            ' refresh with flags two to four.
            ShowMenuDialog(New frmFeatureDefs With {.MacNum = String.Empty}, True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Asks frmFindDevice for a MAC and, if one comes back, selects the matching tree node. MacNum
    ''' is read before the form is disposed.
    ''' </summary>
    Private Sub mnuFindDevice_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFindDevice.Click

        Dim sMacNum As String = ""
        Dim Node As TreeNode

        Try

            Dim newform As New frmFindDevice
            newform.ShowDialog(Me)
            sMacNum = newform.MacNum
            newform.Dispose()

            ' An empty MacNum ends the handler with no message.
            If Len(sMacNum) > 0 Then
                ' The node is looked up in m_TreeNodes by the key that BuildBoxKey makes from the
                ' MAC. Nothing means no node has that key.
                Node = m_TreeNodes.GetNode(BuildBoxKey(sMacNum))
                If Node Is Nothing Then
                    MsgBox("The selected device was not found in the tree.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, _
                           "Device Not Found")
                Else
                    ' Selecting the node saves the open page and shows the device
                    Node.EnsureVisible()
                    treeHW.SelectedNode = Node
                    ' Focus moves to the tree so the selected node is shown as active and keyboard
                    ' input goes there.
                    treeHW.Focus()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' The ProgFirmware verification runs after the light refresh. The firmware form here gets
    ''' neither AllowedMacs nor a ShowReplace setting, unlike the single-box entry.
    ''' </summary>
    Private Sub mnuFirmware_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFirmware.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                RefreshDisplay(False, False, False, True)
                If VerifyDevices(VoipDeviceInfo.DeviceEnums.VerifyTypes.ProgFirmware) Then
                    Dim newform As New frmFirmware
                    newform.ShowDialog(Me)
                    newform.Dispose()
                    RefreshDisplay(False, True, True, True)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuGroupCache_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuGroupCache.Click

        Try
            ShowMenuDialog(New frmGroupCache, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuGroupMember_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuGroupMember.Click

        Try
            ShowMenuDialog(New frmGroupMembers, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Toggles PASS_TRACK.HideBadPasswd, copies it to the menu check mark and stores it in the
    ''' registry, in that order, before the full refresh.
    ''' </summary>
    Private Sub mnuHidePasswd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHidePasswd.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                PASS_TRACK.HideBadPasswd = Not PASS_TRACK.HideBadPasswd
                mnuHidePasswd.Checked = PASS_TRACK.HideBadPasswd
                ' The registry value is written on every toggle, so the chosen state persists.
                SaveBoolToReg(REG_KEY_HIDE_PASSWD, PASS_TRACK.HideBadPasswd)
                ' Devices with an invalid password leave or join the tree
                RefreshDisplay(True, True, True, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuIgnoreList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuIgnoreList.Click

        Try
            ShowMenuDialog(New frmIgnoreList, True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Gathers IP conflicts into IPConflicts and shows them with ShowIPError set to False. The
    ''' refresh with flags two to four runs after every visit, whether or not anything was changed.
    ''' </summary>
    Private Sub mnuIPConflicts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuIPConflicts.Click

        Dim chgsSaved As Boolean
        Dim IPConflicts As List(Of dbIPItem) = Nothing

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Me.Cursor = Cursors.WaitCursor
                dbAccess.Boxes_GetAllIPConflicts(IPConflicts)
                ' ShowIPError is fixed at False for this menu entry.
                Dim newform As New frmIPConflicts() With {.ShowIPError = False, .IPConflicts = IPConflicts}
                Me.Cursor = Cursors.Default
                newform.ShowDialog(Me)
                newform.Dispose()
                RefreshDisplay(False, True, True, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' No save step runs here. RefreshJobInfoBar runs every time the job settings form closes.
    ''' </summary>
    Private Sub mnuJobInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuJobInfo.Click

        Try
            Dim newform As New Contacts.frmJobSettings
            newform.ShowDialog(Me)
            newform.Dispose()
            RefreshJobInfoBar()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuNetworkDiag_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNetworkDiag.Click

        Try
            ShowMenuDialog(New frmNetworkDiag, True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuNetworks_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNetworks.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Dim newform As New frmNetworks
                newform.ShowDialog(Me)
                ' The subnet lookup is cleared before the network status and the full refresh run,
                ' which is the same order the scan flow uses.
                newform.Dispose()
                ' The subnets give the top level of the tree
                ClearSubnetLookup()
                SetNetworkStatus()
                RefreshDisplay(True, True, True, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuNetworkSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNetworkSettings.Click

        Try
            ShowMenuDialog(New frmNetworkGlobal, True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNew.Click

        Try
            ' This is the same call the Close menu item makes.
            PerformNewFile(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOpen.Click

        Try
            PerformOpenFile(True, "")
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' The secure communication state and the job info bar are refreshed only when the options form
    ''' was actually shown. A failed save skips both.
    ''' </summary>
    Private Sub mnuOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions.Click

        Try
            If ShowMenuDialog(New frmOptions, True) Then
                RefreshSecureComm()
                RefreshJobInfoBar()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuPagingDiagnostics_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPagingDiagnostics.Click

        Try
            ShowMenuDialog(New frmPagingDiag, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuPasswdChange_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPasswdChange.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                RefreshDisplay(False, False, False, True)
                If VerifyDevices(VoipDeviceInfo.DeviceEnums.VerifyTypes.ChangePasswd) Then
                    Dim newform As New frmPasswordChange
                    newform.ShowDialog(Me)
                    newform.Dispose()
                    RefreshDisplay(False, True, True, True)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' No page save runs. Extra passwords are removed first, then the tool password is cleared, and
    ''' only a failure of the second step is reported.
    ''' </summary>
    Private Sub mnuPasswdRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPasswdRemove.Click

        Try

            If MsgBox("Remove the main tool password and every other password entered in the tool?" & vbCrLf & vbCrLf & _
                      "Only the factory default passwords will be tried afterwards.", MsgBoxStyle.Question + MsgBoxStyle.YesNo + _
                      MsgBoxStyle.DefaultButton2, "Remove Tool Passwords") <> MsgBoxResult.Yes Then Exit Sub

            ' The extra passwords are cleared before the prompt's promise is checked, so they are
            ' gone even if the tool password update then fails.
            PASS_TRACK.RemoveAllExtraPasswd()
            If Not PASS_TRACK.UpdateToolPassword("", False, True) Then
                MsgBox("The tool passwords could not be removed.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Password Error")
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuPasswdSet_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPasswdSet.Click

        Try
            ' Shows the password form with this window as its owner. No save step or refresh
            ' follows.
            PASS_TRACK.ShowPasswordForm(True, False, 0, False, Me)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPrint.Click

        Try
            ShowMenuDialog(New frmPrint, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuProtocolSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProtocolSettings.Click

        Try
            ' RefreshSecureComm runs only when ShowMenuDialog returns True.
            If ShowMenuDialog(New frmSecureDisplay, False) Then RefreshSecureComm()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Main-menu recovery opens frmRecovery without SingleMac. ChangesMade then picks the refresh
    ''' depth.
    ''' </summary>
    Private Sub mnuRecovery_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRecovery.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Dim newform As New frmRecovery
                newform.ShowDialog(Me)
                If newform.ChangesMade Then
                    RefreshDisplay(False, True, True, True)
                Else
                    RefreshDisplay(False, False, False, True)
                End If
                newform.Dispose()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Removes every box in one transaction, after a page save, a data check and a confirmation
    ''' that defaults to No. The open page form is closed and clicks are ignored while the records
    ''' are deleted.
    ''' </summary>
    Private Sub mnuRemoveAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRemoveAll.Click

        Dim chgsSaved As Boolean
        Dim allGood As Boolean
        Dim sTransaction As String = ""

        Try

            If Not (SaveCurrentFormData(chgsSaved) Or chgsSaved) Then Exit Sub
            ' CheckDataBeforeContinue can stop the removal before the prompt appears. The full
            ' scan calls it too, with different arguments.
            If Not CheckDataBeforeContinue(False, True, False) Then Exit Sub

            If MsgBox("Remove all devices from the current scan results?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + _
                      MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Critical, "Remove All Devices") <> MsgBoxResult.Yes Then Exit Sub

            Me.Cursor = Cursors.WaitCursor
            m_IgnoreClicks = True
            ' CloseCurrentForm runs before the transaction opens, while m_IgnoreClicks is already
            ' set.
            CloseCurrentForm()

            ' Here the result of Begin seeds allGood directly. A failed Begin skips the delete,
            ' the commit and the rollback.
            allGood = dbAccess.Transaction_Begin(sTransaction)
            If allGood Then
                If Not dbAccess.Boxes_DeleteAll(False) Then allGood = False
                If allGood Then
                    allGood = dbAccess.Transaction_Commit(sTransaction)
                Else
                    dbAccess.Transaction_Rollback(sTransaction)
                End If
            End If

            ' The update and reset flags are cleared whether or not the delete succeeded. Only a
            ' success marks the job as needing a save.
            m_UpdateRequired = False
            m_ResetRequired = False
            If allGood Then SetSaveRequired(True)
            ' Clicks are accepted again before the full refresh. The Finally clears the flag once
            ' more for the exception path.
            m_IgnoreClicks = False
            RefreshDisplay(True, True, True, True)

            ' The error message comes after the refresh, so the display is rebuilt in either
            ' outcome.
            If Not allGood Then
                Me.Cursor = Cursors.Default
                MsgBox("The devices could not be removed at this time.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Data Error")
            End If

        Catch ex As Exception
            dbAccess.Transaction_Rollback(sTransaction)
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Whatever frmRemoveDevices did, the refresh with all four flags runs after it.
    ''' </summary>
    Private Sub mnuRemoveSelected_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRemoveSelected.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Dim newform As New frmRemoveDevices
                newform.ShowDialog(Me)
                newform.Dispose()
                RefreshDisplay(True, True, True, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuReplaceDevices_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuReplaceDevices.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                RefreshDisplay(False, False, False, True)
                ' An empty MAC is passed here, whereas the context-menu Replace passes the
                ' selected box's MAC.
                PerformReplaceDevices("")
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Runs frmReset for the devices of the calling menu item: all, the updated ones, the selected
    ''' box, or those chosen in frmSelectDevices.
    ''' </summary>
    Private Sub PerformReset(ByVal VerifyType As VoipDeviceInfo.DeviceEnums.VerifyTypes, ByVal ResetMacs As HashSet(Of String))

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                RefreshDisplay(False, False, False, True)
                ' ResetMacs is Nothing for Reset All and Reset Updated, and a chosen or one-MAC
                ' set otherwise. VerifyDevices receives it unchanged.
                If Not VerifyDevices(VerifyType, ResetMacs) Then Exit Sub

                ' The confirmation prompt appears only when the REG_KEY_RESET_CONFIRM setting
                ' reads True, with REG_DEF_RESET_CONFIRM passed as the default.
                If GetBoolFromReg(REG_KEY_RESET_CONFIRM, REG_DEF_RESET_CONFIRM) Then
                    If MsgBox("Reset the devices now?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Confirm Reset") <> MsgBoxResult.Yes Then Exit Sub
                End If

                Dim newform As New frmReset With {.ShowReplace = True}
                ' VerifyType also picks the form's mode. ResetUpdated and ResetSelected have their
                ' own setters, and any other type, including ResetAll, falls to SetResetAll.
                Select Case VerifyType
                    Case VoipDeviceInfo.DeviceEnums.VerifyTypes.ResetUpdated
                        newform.SetResetUpdated()
                    Case VoipDeviceInfo.DeviceEnums.VerifyTypes.ResetSelected
                        newform.SetResetSelected(ResetMacs)
                    Case Else
                        newform.SetResetAll()
                End Select
                newform.ShowDialog(Me)
                newform.Dispose()
                RefreshDisplay(False, True, True, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuResetAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuResetAll.Click

        Try
            PerformReset(VoipDeviceInfo.DeviceEnums.VerifyTypes.ResetAll, Nothing)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuResetSelected_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuResetSelected.Click

        Try
            ' m_SelectResetMacs is passed ByRef and keeps the last choice, so the selection form
            ' starts from it next time. The reset runs only when SelectDevices returns True.
            If SelectDevices(frmSelectDevices.SelectTypes.Reset, m_SelectResetMacs) Then
                PerformReset(VoipDeviceInfo.DeviceEnums.VerifyTypes.ResetSelected, m_SelectResetMacs)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Resets only the selected box by passing a one-MAC set as ResetSelected.
    ''' </summary>
    Private Sub mnuResetSingle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuResetSingle.Click

        Dim sMacNum As String = ""
        Dim sDevName As String = ""

        Try
            If GetSelectedBoxInfo(sMacNum, sDevName) Then
                Dim listMacs As New HashSet(Of String)
                listMacs.Add(sMacNum)
                PerformReset(VoipDeviceInfo.DeviceEnums.VerifyTypes.ResetSelected, listMacs)
            Else
                ' With no selection, the user is told to pick a device, and PerformReset is never
                ' called.
                MsgBox("Select a device in the tree first.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "No Device Selected")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuResetUpdated_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuResetUpdated.Click

        Try
            PerformReset(VoipDeviceInfo.DeviceEnums.VerifyTypes.ResetUpdated, Nothing)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuSamplePage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSamplePage.Click

        Try
            ShowMenuDialog(New frmSamplePage, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSave.Click

        Try
            SaveSnapshotFromMenu(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSaveAs.Click

        Try
            SaveSnapshotFromMenu(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Shared by Save and Save As. An error is shown only when the save failed and was not
    ''' cancelled, and a read-only destination adds a second line to the message. Any exception
    ''' reaches the calling handler's Catch.
    ''' </summary>
    Private Sub SaveSnapshotFromMenu(ByVal SaveAs As Boolean)

        Dim chgsSaved As Boolean
        Dim SnapshotCancelled As Boolean
        Dim SnapshotPath As String = ""
        Dim ErrMsg As String

        If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
            RefreshDisplay(False, False, False, True)
            ' For example, if the user cancels, PerformSaveSnapshot returns False with
            ' SnapshotCancelled True, so no message appears. SnapshotPath, as returned, is what
            ' the read-only check tests.
            If Not PerformSaveSnapshot(SaveAs, SnapshotCancelled, SnapshotPath) AndAlso Not SnapshotCancelled Then
                ErrMsg = "The snapshot file could not be saved."
                If Nortavio.Common.FileControl.FileIsReadOnly(SnapshotPath) Then
                    ErrMsg = ErrMsg & vbCrLf & "The destination file is read-only."
                End If
                MsgBox(ErrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Save Error")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Lets the user choose the devices for a scan, update or reset; the choice is kept in
    ''' SelectedMacs for the next time. Returns False when the user cancelled.
    ''' </summary>
    Private Function SelectDevices(ByVal SelectType As frmSelectDevices.SelectTypes, ByRef SelectedMacs As HashSet(Of String)) As Boolean

        Dim chgsSaved As Boolean
        Dim DoContinue As Boolean

        ' A failed save returns False at once, so the caller never starts its operation.
        If Not (SaveCurrentFormData(chgsSaved) Or chgsSaved) Then Return False

        Dim newform As New frmSelectDevices
        newform.SelectType = SelectType
        ' The previous selection is handed to the form before it is shown.
        newform.SelectedMacs = SelectedMacs
        newform.ShowDialog(Me)
        DoContinue = newform.DoContinue
        ' SelectedMacs is replaced only when the user continues, so a cancel keeps the earlier
        ' choice for next time.
        If DoContinue Then SelectedMacs = newform.SelectedMacs
        newform.Dispose()

        ' Continuing with Nothing or an empty set still returns False. For example, DoContinue
        ' True with zero MACs gives False.
        Return DoContinue AndAlso SelectedMacs IsNot Nothing AndAlso SelectedMacs.Count > 0

    End Function

    ''' <summary>
    ''' Runs frmScan: every device when ScanMacs is Nothing, else the given ones; with ScanMissing
    ''' the devices found that are not loaded yet.
    ''' </summary>
    Private Sub PerformScan(ByVal ScanMacs As HashSet(Of String), Optional ByVal ScanMissing As Boolean = False)

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                ' A full scan reloads every device, so pending updates are offered first
                If ScanMacs Is Nothing AndAlso Not ScanMissing AndAlso Not CheckDataBeforeContinue(False, False, False) Then Exit Sub

                Dim newform As New frmScan
                ' ScanMissing takes precedence over ScanMacs. With ScanMacs set to Nothing and
                ' ScanMissing False, no setter is called at all.
                If ScanMissing Then
                    newform.SetScanMissing()
                ElseIf ScanMacs IsNot Nothing Then
                    newform.SetScanSelected(ScanMacs)
                End If
                newform.ShowDialog(Me)
                newform.Dispose()

                ' Every scan dialog marks the job as needing a save and clears the subnet lookup
                ' before the refresh, whatever the scan found.
                SetSaveRequired(True)
                ClearSubnetLookup()
                RefreshDisplay(False, True, True, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuScanAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuScanAll.Click

        Try
            PerformScan(Nothing)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuScanMissing_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuScanMissing.Click

        Try
            PerformScan(Nothing, True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuScanSelected_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuScanSelected.Click

        Try
            ' Uses the same select-then-run pattern as Reset Selected, with m_SelectScanMacs as
            ' the remembered set.
            If SelectDevices(frmSelectDevices.SelectTypes.Scan, m_SelectScanMacs) Then
                PerformScan(m_SelectScanMacs)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuScanSingle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuScanSingle.Click

        Dim sMacNum As String = ""
        Dim sDevName As String = ""

        Try
            If GetSelectedBoxInfo(sMacNum, sDevName) Then
                Dim listMacs As New HashSet(Of String)
                listMacs.Add(sMacNum)
                PerformScan(listMacs)
            Else
                MsgBox("Select a device in the tree first.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "No Device Selected")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuScope_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuScope.Click

        Try
            ShowMenuDialog(New frmScope, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' This one handler serves both the main menu item and the context-menu item.
    ''' </summary>
    Private Sub mnuSecureAdjust_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSecureAdjust.Click, mnuSecureAdjustContext.Click

        Try
            If ShowMenuDialog(New frmSecureAdjust, True) Then RefreshSecureComm()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuSecureComm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSecureComm.Click

        Try
            If ShowMenuDialog(New frmSecureComm, True) Then RefreshSecureComm()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuSecurePermissions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSecurePermissions.Click

        Try
            ShowMenuDialog(New frmSecurity, True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuSetFeatures_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSetFeatures.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Dim newform As New frmSetFeatures
                newform.ShowDialog(Me)
                If newform.AnyChanged Then
                    RefreshDisplay(False, True, True, True)
                Else
                    RefreshDisplay(False, False, False, True)
                End If
                newform.Dispose()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuSIPConflicts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSIPConflicts.Click

        Dim chgsSaved As Boolean
        Dim DoScan As Boolean
        Dim SIPConflicts As List(Of dbSIPAddress) = Nothing

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                Me.Cursor = Cursors.WaitCursor
                DoScan = dbAccess.SIPAddress_GetAllConflicts(SIPConflicts)
                Dim newform As New frmSIPConflicts() With {.HadDetectError = (DoScan = False),
                                                           .ConfType = frmSIPConflicts.ConfTypes.AllConflicts,
                                                           .ConflictItems = SIPConflicts}
                Me.Cursor = Cursors.Default
                newform.ShowDialog(Me)
                If newform.AnyCleared Then RefreshDisplay(False, True, True, True)
                newform.Dispose()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub mnuStaticCache_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStaticCache.Click

        Try
            ShowMenuDialog(New frmStaticCache, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuToolNetwork_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuToolNetwork.Click

        Try
            ' SetNetworkStatus runs only when the tool settings form was actually shown.
            If ShowMenuDialog(New frmToolSettings, False) Then SetNetworkStatus()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Sends the settings of the devices of UpdateType, then refreshes the tree.
    ''' </summary>
    Private Sub UpdateFromMenu(ByVal UpdateType As UpdateTypes, ByVal UpdateMacs As HashSet(Of String))

        Dim DoCancel As Boolean, SaveStopped As Boolean, ResetShown As Boolean

        Try
            ' The refresh with flags two to four runs after PerformSystemUpdate returns, whatever
            ' it reported through its outcome arguments.
            PerformSystemUpdate(UpdateType, UpdateMacs, False, True, True, DoCancel, SaveStopped, ResetShown)
            RefreshDisplay(False, True, True, True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuUpdateAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUpdateAll.Click

        Try
            UpdateFromMenu(UpdateTypes.UpdateAll, Nothing)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuUpdateChanged_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUpdateChanged.Click

        Try
            UpdateFromMenu(UpdateTypes.UpdateChanged, Nothing)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuUpdateSelected_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUpdateSelected.Click

        Try
            ' m_SelectUpdateMacs is the remembered set for updates, kept separate from the scan
            ' and reset sets.
            If SelectDevices(frmSelectDevices.SelectTypes.Update, m_SelectUpdateMacs) Then
                UpdateFromMenu(UpdateTypes.UpdateSelected, m_SelectUpdateMacs)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuUpdateSingle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUpdateSingle.Click

        Dim sMacNum As String = ""
        Dim sDevName As String = ""

        Try
            If GetSelectedBoxInfo(sMacNum, sDevName) Then
                Dim listMacs As New HashSet(Of String)
                listMacs.Add(sMacNum)
                ' The single-box update sends a one-MAC set with the same UpdateSelected type used
                ' by Update Selected.
                UpdateFromMenu(UpdateTypes.UpdateSelected, listMacs)
            Else
                MsgBox("Select a device in the tree first.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "No Device Selected")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Both refreshes here are the light one, so no wider refresh follows an upload.
    ''' </summary>
    Private Sub mnuUploadFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuUploadFiles.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                RefreshDisplay(False, False, False, True)
                If VerifyDevices(VoipDeviceInfo.DeviceEnums.VerifyTypes.UploadFiles) Then
                    Dim newform As New frmUploadFiles
                    newform.ShowDialog(Me)
                    newform.Dispose()
                    RefreshDisplay(False, False, False, True)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuVerifyDevices_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuVerifyDevices.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                ' Always shown, even when no device still needs verification
                VerifyDevices(VoipDeviceInfo.DeviceEnums.VerifyTypes.AllTypes, Nothing, True)
                ' After verification, only the third and fourth flags are set.
                RefreshDisplay(False, False, True, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the single-box reset, scan and update, this handler saves the page before it checks
    ''' the selection.
    ''' </summary>
    Private Sub mnuVerifySingle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuVerifySingle.Click

        Dim sMacNum As String = ""
        Dim sDevName As String = ""
        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                If GetSelectedBoxInfo(sMacNum, sDevName) Then
                    Dim listMacs As New HashSet(Of String)
                    listMacs.Add(sMacNum)
                    ' The True third argument is the same one the Verify Devices entry passes.
                    VerifyDevices(VoipDeviceInfo.DeviceEnums.VerifyTypes.VerifySelected, listMacs, True)
                    RefreshDisplay(False, False, True, True)
                Else
                    MsgBox("Select a device in the tree first.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "No Device Selected")
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuViewSyslog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuViewSyslog.Click

        Try
            ' The viewer is a program of its own and tells the user when it cannot be started
            LaunchSyslogViewer()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Once VolumeAdjustAll verification passes, AnyDataSaved picks the refresh depth.
    ''' </summary>
    Private Sub mnuVolumeAdjustments_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuVolumeAdjustments.Click

        Dim chgsSaved As Boolean

        Try

            If SaveCurrentFormData(chgsSaved) Or chgsSaved Then
                RefreshDisplay(False, False, False, True)
                If VerifyDevices(VoipDeviceInfo.DeviceEnums.VerifyTypes.VolumeAdjustAll) Then
                    Dim newform As New frmVolume
                    newform.ShowDialog(Me)
                    If newform.AnyDataSaved Then
                        RefreshDisplay(False, True, True, True)
                    Else
                        RefreshDisplay(False, False, False, True)
                    End If
                    newform.Dispose()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuVolumeOffsets_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuVolumeOffsets.Click

        Try
            ' False asks ShowMenuDialog for the light refresh after the volume offsets form
            ' closes.
            ShowMenuDialog(New frmVolumeOffsets, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

End Class
