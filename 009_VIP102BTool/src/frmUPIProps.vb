' Edits the per-device paging properties (a dbUPIProps record) for the device keyed by MacNum,
' using the device's dbHWSettings record and feature set to decide which controls are shown. On
' load, InitializeControls fills the combo boxes. LoadData(True) then reads the hardware settings,
' box record and feature set into the capability flags, and LoadValues copies the record into the
' controls and recomputes every dependent panel. Change handlers mark pending edits through
' SetChangedState. Apply runs SaveData, which validates with VerifyData, rebuilds the record from
' the visible controls and writes it inside a transaction. m_IgnoreClicks is the shared guard that
' keeps programmatic control updates from counting as user edits.
Option Strict Off
Option Explicit On

Imports VoipDataAccess.DataItems
Imports VoipShell
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Friend Class frmUPIProps
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Device key used for every database lookup in this form; it must be assigned through MacNum
    ''' before the form loads, because the Load handler immediately calls LoadData(True) with it.
    ''' </summary>
    Private m_MacNum As String
    ''' <summary>
    ''' Set by SetChangedState; when False, SaveData returns success without validating or writing
    ''' anything.
    ''' </summary>
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' Raised while code fills controls so that their change events skip SetChangedState(True) and
    ''' the dependent-panel refreshes; LoadData saves and restores the previous value so nested
    ''' callers keep their own guard.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    ''' <summary>
    ''' Stays -1 until LoadData(True) reads the box record; afterwards it is the index into DEVINFO
    ''' used for every HasFeature test.
    ''' </summary>
    Private m_DevType As Integer
    ''' <summary>
    ''' Version and feature set read in LoadData(True) and passed together to each HasFeature call;
    ''' both are reset to Nothing before every device reload.
    ''' </summary>
    Private m_VersObj As System.Version
    Private m_FeatSet As FeatureSet
    ''' <summary>
    ''' Refreshed in LoadData(True); SetChangedState uses it to decide whether the editable source
    ''' and destination combos replace the read-only text boxes.
    ''' </summary>
    Private m_IsSample As Boolean
    Private m_NumAudioChannels As Integer
    ''' <summary>
    ''' Capability flags derived from DEVINFO and the feature set. LoadData(True) clears all five
    ''' before reading, so a failed lookup leaves every feature-dependent control hidden and
    ''' SaveData falls back to fixed defaults for those fields.
    ''' </summary>
    Private m_HasValGateway As Boolean
    Private m_HasFXOOutOrig As Boolean
    Private m_HasFXOOutVolume As Boolean
    Private m_HasDialToneType As Boolean
    Private m_HasAutoDTMF As Boolean
    ''' <summary>
    ''' Hardware settings of the device. Every *Allowed helper returns False while this is Nothing,
    ''' and LoadValues substitutes a defaults record if it is still Nothing when values are loaded.
    ''' </summary>
    Private m_HWSettings As dbHWSettings = Nothing
    ''' <summary>
    ''' Tracks the current scaling factor; used to choose button image sizes and to offset the
    ''' hardware combos by one scaled pixel.
    ''' </summary>
    Private m_Scaler As New GuiScaler

    ''' <summary>
    ''' Runs whenever the form is scaled. The base scaling happens first so the scaler records the
    ''' factor actually applied, and the button images are then re-chosen for that factor.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The order matters: the combos must be filled by InitializeControls before LoadData selects
    ''' values in them, and the guard stays raised throughout so that filling them is not seen as an
    ''' edit. Finally drops the guard even if loading throws.
    ''' </summary>
    Private Sub frmUPIProps_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' SetChangedState(False) runs before m_IsSample has been read, so at this point the
            ' hardware text boxes are shown rather than the combos.
            m_IgnoreClicks = True
            Call SetChangedState(False)
            Call InitializeControls()
            Call LoadData(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' Device key for the form; setting it after load has no effect until LoadData(True) runs
    ''' again.
    ''' </summary>
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            ' ApplyChanges reports its own failures, so the result is not needed here.
            Call ApplyChanges()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Discards unsaved edits by reloading only the stored paging record. The cached hardware
    ''' settings and capability flags are kept, and LoadData clears the pending-changes state
    ''' afterwards.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Call LoadData(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the controls with a fresh defaults record without raising the guard. Each control
    ''' whose value actually changes therefore fires its handler and marks changes pending, so the
    ''' defaults reach the database only after Apply.
    ''' </summary>
    Private Sub cmdDefaults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Try
            Dim NewRec As New dbUPIProps
            Call InitDefaults(NewRec)
            NewRec.MacNum = m_MacNum
            Call LoadValues(NewRec)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Saves pending edits first. ApplyChanges also returns True when nothing was changed, so the
    ''' upload can proceed on an unmodified form. Sample devices are then refused, and the device is
    ''' verified through the main form before the upload dialog opens.
    ''' </summary>
    Private Sub cmdUpload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUpload.Click
        Try
            If ApplyChanges() Then
                If DeviceInfo.IsSampleDevice(m_MacNum) Then
                    MsgBox("File upload is not available for sample devices.", MsgBoxStyle.Exclamation, "Upload Not Available")

                ElseIf frmMaine.DefInstance.VerifyDevices(DeviceEnums.VerifyTypes.UploadSelected, New HashSet(Of String) From {m_MacNum}) = True Then
                    Dim Verified As Boolean
                    ' Verified starts False, so the dialog opens only when this lookup sets it
                    ' True.
                    dbAccess.Boxes_GetVerifiedState(m_MacNum, Verified)
                    If Verified Then
                        ' The upload dialog is restricted to this one device and to the custom
                        ' page alert file type, and it is disposed as soon as the modal dialog
                        ' closes.
                        Dim Upload As New frmUploadFiles
                        Upload.LimitMac = m_MacNum
                        Upload.LimitType = DeviceEnums.UploadFileTypes.CustomPageAlert
                        Upload.ShowDialog()
                        Upload.Dispose()
                    Else
                        MsgBox("File upload cannot not be performed at this time.", MsgBoxStyle.Exclamation, "Verification Required")

                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The paging mode feeds both DTMFValuesAllowed (needs Analog) and the routing checks (Nortavio),
    ''' so both panels are recomputed.
    ''' </summary>
    Private Sub cboIFMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboIFMode.SelectedIndexChanged
        Try
            ' Selection changes made while the guard is raised, such as during LoadValues, fall
            ' through without marking changes; LoadValues refreshes the same panels itself in its
            ' Finally block.
            If m_IgnoreClicks = False Then
                Call SetChangedState(True)
                Call SetDTMFPanelState()
                Call SetRPDestState()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The paging method controls both the store-and-forward panel (shown only for StoreAndPlay)
    ''' and the DTMF panel, which DTMFValuesAllowed also ties to StoreAndPlay.
    ''' </summary>
    Private Sub cboStoreForward_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboStoreForward.SelectedIndexChanged
        Try
            If m_IgnoreClicks = False Then
                Call SetChangedState(True)
                Call SetDTMFPanelState()
                Call SetPagingMethodState()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only sample devices can change the page output here, and the change is written to the
    ''' hardware settings immediately instead of waiting for Apply. SetChangedState shows this combo
    ''' only while no edits are pending, so the LoadData(True) reload after a successful write
    ''' cannot discard unsaved edits.
    ''' </summary>
    Private Sub cboPageDest_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPageDest.SelectedIndexChanged
        Try
            If m_IgnoreClicks = False Then
                If DeviceInfo.IsSampleDevice(m_MacNum) = True Then
                    ' The VB And operator evaluates both sides; neither side dereferences
                    ' anything, so no short-circuit is needed.
                    If (cboPageDest.SelectedItem Is Nothing = False And m_HWSettings Is Nothing = False) Then
                        Dim CurrValue As Integer = CType(cboPageDest.SelectedItem, clsItemForList).ItemVal
                        ' Reselecting the value already stored does nothing, which avoids a write
                        ' and a reload when the selection merely repeats.
                        If (CurrValue <> m_HWSettings.PageDest) Then
                            ' The write goes through a clone, so if it fails, m_HWSettings still
                            ' holds the stored value used below to restore the selection.
                            Dim Rec As dbHWSettings = m_HWSettings.Clone
                            Rec.PageDest = CurrValue
                            If dbAccess.HWSettings_AddEdit(Rec) Then
                                ' A full device reload is needed because the page output decides
                                ' the visibility of the volume, DTMF, FXO and routing controls.
                                Call LoadData(True)
                            Else
                                MsgBox("The Page Output setting could not be changed at this time.", MsgBoxStyle.Exclamation, "Data Error")
                                Try
                                    ' The guard is raised while the old selection is restored, so
                                    ' the revert does not re-enter this handler and attempt
                                    ' another write.
                                    m_IgnoreClicks = True
                                    If SelectComboByValue(cboPageDest, m_HWSettings.PageDest) = False Then
                                        cboPageDest.SelectedIndex = -1
                                    End If
                                Catch ex As Exception
                                    Trace.WriteLine(ex.ToString)
                                Finally
                                    m_IgnoreClicks = False
                                End Try
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the page output handler for the page input. The page input decides whether FXS or
    ''' FXO routing applies, so a successful write is followed by a full LoadData(True).
    ''' </summary>
    Private Sub cboPageSource_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPageSource.SelectedIndexChanged
        Try
            If m_IgnoreClicks = False Then
                If DeviceInfo.IsSampleDevice(m_MacNum) = True Then
                    If (cboPageSource.SelectedItem Is Nothing = False And m_HWSettings Is Nothing = False) Then
                        Dim CurrValue As Integer = CType(cboPageSource.SelectedItem, clsItemForList).ItemVal
                        If (CurrValue <> m_HWSettings.PageSource) Then
                            ' The clone keeps the cached settings intact so a failed write can
                            ' restore the previous selection below.
                            Dim Rec As dbHWSettings = m_HWSettings.Clone
                            Rec.PageSource = CurrValue
                            If dbAccess.HWSettings_AddEdit(Rec) Then
                                Call LoadData(True)
                            Else
                                MsgBox("The Page Input setting could not be changed at this time.", MsgBoxStyle.Exclamation, "Data Error")
                                Try
                                    m_IgnoreClicks = True
                                    If SelectComboByValue(cboPageSource, m_HWSettings.PageSource) = False Then
                                        cboPageSource.SelectedIndex = -1
                                    End If
                                Catch ex As Exception
                                    Trace.WriteLine(ex.ToString)
                                Finally
                                    m_IgnoreClicks = False
                                End Try
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both routing combos, because the chosen destination decides whether the
    ''' ring timeout or the auto destination field is shown.
    ''' </summary>
    Private Sub RPDest_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFXSRPDest.SelectedIndexChanged, cboFXORPDest.SelectedIndexChanged
        Try
            If m_IgnoreClicks = False Then
                Call SetChangedState(True)
                Call SetRPDestState()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The upload button is enabled only while the custom page sound box is ticked.
    ''' </summary>
    Private Sub chkCustomPageSound_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCustomPageSound.CheckedChanged
        Try
            If m_IgnoreClicks = False Then
                Call SetChangedState(True)
                Call SetCustomUploadState()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The digit count and post-DTMF delay combos and their labels are shown only while DTMF
    ''' signaling is ticked.
    ''' </summary>
    Private Sub chkDTMFSignaling_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDTMFSignaling.CheckedChanged
        Try
            If m_IgnoreClicks = False Then
                Call SetChangedState(True)
                Call SetDTMFSignalingState()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by the numeric text boxes. The key is suppressed when Allow_Digits_Only returns
    ''' KeyAscii as 0, and it is also suppressed if the check throws, so a failure rejects the
    ''' character instead of inserting it.
    ''' </summary>
    Private Sub NumBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSilenceTimeout.KeyPress, txtPassCode.KeyPress, txtPageSecCode.KeyPress, txtFXOOutHookDelay.KeyPress, txtAbsoluteTimeout.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Call Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' Shared by the two DTMF string fields; the key is swallowed when Allow_DTMFChars_Only returns
    ''' KeyAscii as 0, or if the check throws.
    ''' </summary>
    Private Sub DTMF_Field_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAutoDTMF.KeyPress, txtFXOAutoDest.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Call Allow_DTMFChars_Only(KeyAscii, True)
            If KeyAscii = 0 Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' The label is updated even while the guard is raised, so values set during LoadValues are
    ''' displayed; only the changed state depends on the guard.
    ''' </summary>
    Private Sub tbRecVol_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbRecVol.ValueChanged
        Try
            If m_IgnoreClicks = False Then
                Call SetChangedState(True)
            End If
            Call SetVolumeLabel(tbRecVol, lblRecValue)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the receive slider: the label always follows the value, and only user moves mark
    ''' changes pending.
    ''' </summary>
    Private Sub tbXmtVol_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbXmtVol.ValueChanged
        Try
            If m_IgnoreClicks = False Then
                Call SetChangedState(True)
            End If
            Call SetVolumeLabel(tbXmtVol, lblXmtValue)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Catch-all for fields that affect no other control's visibility; they only mark changes
    ''' pending.
    ''' </summary>
    Private Sub Item_DataChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSilenceTimeout.TextChanged, txtPassCode.TextChanged, txtPageSecCode.TextChanged, txtFXOOutHookDelay.TextChanged, txtAutoDTMF.TextChanged, txtAbsoluteTimeout.TextChanged, txtFXOAutoDest.TextChanged, cboPageVolume.SelectedIndexChanged, cboForwardRepeat.SelectedIndexChanged, cboInterPageDelay.SelectedIndexChanged, cboPotsPriority.SelectedIndexChanged, chkPrePageAlertTone.CheckedChanged, chkFXOOutCIDWait.CheckedChanged, cboDelayAfterDTMF.SelectedIndexChanged, cboDTMFDigits.SelectedIndexChanged, cboFXSRingTimeout.SelectedIndexChanged, cboDialToneType.SelectedIndexChanged
        Try
            If m_IgnoreClicks = False Then
                Call SetChangedState(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' SaveData reports validation problems itself through MsgShown, so the generic message appears
    ''' only for failures it did not explain, such as a failed transaction. An exception leaves
    ''' Saved False.
    ''' </summary>
    Private Function ApplyChanges() As Boolean
        Dim Saved As Boolean
        Dim MsgShown As Boolean
        Try
            Saved = SaveData(MsgShown)
            If Saved = False And MsgShown = False Then
                MsgBox("Modified settings could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Saved
    End Function

    ''' <summary>
    ''' The auto DTMF field requires both the feature and a page output of FXO.
    ''' </summary>
    Private Function AutoDTMFAllowed() As Boolean
        Dim Allowed As Boolean = False
        If m_HasAutoDTMF Then
            If m_HWSettings Is Nothing = False Then
                If m_HWSettings.PageDest = HW_PageDest.FXO Then Allowed = True
            End If
        End If
        Return Allowed
    End Function

    ''' <summary>
    ''' Moves the caret to the start of the four hardware display boxes with nothing selected, so
    ''' loaded text is not left highlighted; any error is ignored.
    ''' </summary>
    Private Sub DeselectHardwareText()
        Try
            txtPageSource.SelectionStart = 0
            txtPageSource.SelectionLength = 0
            txtPageDest.SelectionStart = 0
            txtPageDest.SelectionLength = 0
            txtMusicVolume.SelectionStart = 0
            txtMusicVolume.SelectionLength = 0
            txtAlertVolume.SelectionStart = 0
            txtAlertVolume.SelectionLength = 0
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' All three conditions must hold: Analog mode, StoreAndPlay method and page output FXO. For
    ''' example, Nortavio mode with StoreAndPlay still yields False, which hides the DTMF panel and
    ''' makes SaveData reset the DTMF fields.
    ''' </summary>
    Private Function DTMFValuesAllowed(ByVal CurrMode As UPIPageModes, ByVal CurrMethod As StoreFwdTypes) As Boolean
        Dim Allowed As Boolean = False
        If CurrMode = UPIPageModes.Analog Then
            If CurrMethod = StoreFwdTypes.StoreAndPlay Then
                If m_HWSettings Is Nothing = False Then
                    If m_HWSettings.PageDest = HW_PageDest.FXO Then Allowed = True
                End If
            End If
        End If
        Return Allowed
    End Function

    ''' <summary>
    ''' Same test as FXOOutHookDelayAllowed: the feature plus a page output of FXO. The two are kept
    ''' separate so each control's rule can change independently.
    ''' </summary>
    Private Function FXOOutCIDWaitAllowed() As Boolean
        Dim Allowed As Boolean = False
        If m_HasFXOOutOrig Then
            If m_HWSettings Is Nothing = False Then
                If m_HWSettings.PageDest = HW_PageDest.FXO Then Allowed = True
            End If
        End If
        Return Allowed
    End Function

    ''' <summary>
    ''' Gates both the visibility and the validation of the on-hook delay; the same rule decides
    ''' whether SaveData takes the typed delay.
    ''' </summary>
    Private Function FXOOutHookDelayAllowed() As Boolean
        Dim Allowed As Boolean = False
        If m_HasFXOOutOrig Then
            If m_HWSettings Is Nothing = False Then
                If m_HWSettings.PageDest = HW_PageDest.FXO Then Allowed = True
            End If
        End If
        Return Allowed
    End Function

    ''' <summary>
    ''' Requires the output volume feature and a page output of FXO; SetVolumeStates and SaveData
    ''' both use it for the receive and transmit sliders.
    ''' </summary>
    Private Function FXOOutVolumeAllowed() As Boolean
        Dim Allowed As Boolean = False
        If m_HasFXOOutVolume Then
            If m_HWSettings Is Nothing = False Then
                If m_HWSettings.PageDest = HW_PageDest.FXO Then Allowed = True
            End If
        End If
        Return Allowed
    End Function

    ''' <summary>
    ''' Applies only when the page input is FXO. With page output FXO it is always offered;
    ''' otherwise the comment below covers the gateway case.
    ''' </summary>
    Private Function FXORPDestAllowed(ByVal CurrMode As UPIPageModes) As Boolean
        Dim Allowed As Boolean = False
        If m_HasFXOOutOrig Then
            If m_HWSettings Is Nothing = False Then
                If m_HWSettings.PageSource = HW_PageSource.FXO Then
                    If m_HWSettings.PageDest = HW_PageDest.FXO Then
                        Allowed = True
                    Else
                        ' Without FXO output, routing is still offered for Nortavio mode on a
                        ' gateway-capable device.
                        If m_HasValGateway And CurrMode = UPIPageModes.Nortavio Then
                            Allowed = True
                        End If
                    End If
                End If
            End If
        End If
        Return Allowed
    End Function

    ''' <summary>
    ''' Mirror of FXORPDestAllowed for page input FXS. For example, with input FXS and output
    ''' Speaker it returns True only when the device has the gateway and the mode is Nortavio; in
    ''' Analog mode it returns False.
    ''' </summary>
    Private Function FXSRPDestAllowed(ByVal CurrMode As UPIPageModes) As Boolean
        Dim Allowed As Boolean = False
        If m_HasFXOOutOrig Then
            If m_HWSettings Is Nothing = False Then
                If m_HWSettings.PageSource = HW_PageSource.FXS Then
                    If m_HWSettings.PageDest = HW_PageDest.FXO Then
                        Allowed = True
                    Else
                        If m_HasValGateway And CurrMode = UPIPageModes.Nortavio Then
                            Allowed = True
                        End If
                    End If
                End If
            End If
        End If
        Return Allowed
    End Function

    ''' <summary>
    ''' True for every destination that involves the page input, either alone or as primary or
    ''' fallback; SIP_Only returns False and hides the auto destination field.
    ''' </summary>
    Private Function FXOAutoDestAllowed(ByVal DestType As RPDestTypes) As Boolean
        If DestType = RPDestTypes.PageInput_Only Then Return True
        If DestType = RPDestTypes.SIP_PageInput Then Return True
        If DestType = RPDestTypes.PageInput_SIP Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Same destination set as FXOAutoDestAllowed; with SIP_Only the ring timeout is hidden and
    ''' SaveData stores 30.
    ''' </summary>
    Private Function FXSRingTimeoutAllowed(ByVal DestType As RPDestTypes) As Boolean
        If DestType = RPDestTypes.PageInput_Only Then Return True
        If DestType = RPDestTypes.SIP_PageInput Then Return True
        If DestType = RPDestTypes.PageInput_SIP Then Return True
        Return False
    End Function

    ''' <summary>
    ''' The page volume panel is shown, and its value saved, only when the page output is the
    ''' speaker.
    ''' </summary>
    Private Function PageVolumeAllowed() As Boolean
        Dim Allowed As Boolean = False
        If m_HWSettings Is Nothing = False Then
            If m_HWSettings.PageDest = HW_PageDest.Speaker Then Allowed = True
        End If
        Return Allowed
    End Function

    ''' <summary>
    ''' With no selection this returns Nothing, which for an enum is its default value; callers
    ''' compare the result against StoreAndPlay.
    ''' </summary>
    Private Function GetPagingMethod() As StoreFwdTypes
        If cboStoreForward.SelectedItem Is Nothing Then
            Return Nothing
        Else
            Return CType(CType(cboStoreForward.SelectedItem, clsItemForList).ItemVal, StoreFwdTypes)
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing (the enum default) when the device lacks the gateway feature, whatever the
    ''' combo shows; SaveData stores that value as IFMode.
    ''' </summary>
    Private Function GetPagingMode() As UPIPageModes
        If m_HasValGateway = False Then
            Return Nothing
        Else
            If cboIFMode.SelectedItem Is Nothing Then
                Return Nothing
            Else
                Return CType(CType(cboIFMode.SelectedItem, clsItemForList).ItemVal, UPIPageModes)
            End If
        End If
    End Function

    ''' <summary>
    ''' Each control is filled inside its own Try, so one failure does not stop the rest. The result
    ''' is False if any block failed, and the Finally in each block pairs every BeginUpdate with
    ''' EndUpdate.
    ''' </summary>
    Private Function InitializeControls() As Boolean
        InitializeControls = True
        'MaxLength for PassCode
        Try
            ' MaxLength is the digit count of the largest accepted value: 3600 gives 4 characters
            ' and 600 gives 3, matching the ranges VerifyData enforces.
            txtAbsoluteTimeout.MaxLength = CStr(3600).Length
            txtSilenceTimeout.MaxLength = CStr(600).Length
            txtFXOOutHookDelay.MaxLength = CStr(UPI_HOOK_DELAY_MAX).Length
            txtPassCode.MaxLength = 10
            txtPageSecCode.MaxLength = 10
            txtFXOAutoDest.MaxLength = 64
            txtAutoDTMF.MaxLength = 64

            ' The slider range bounds what LoadValues accepts from the record; stored levels
            ' outside -48..28 are shown as 0.
            tbRecVol.Minimum = -48
            tbRecVol.Maximum = 28
            tbRecVol.Value = 0
            tbXmtVol.Minimum = -48
            tbXmtVol.Maximum = 28
            tbXmtVol.Value = 0
        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)
        End Try

        Try
            cboIFMode.BeginUpdate()
            cboIFMode.Items.Clear()
            ' Items carry the enum value in ItemVal with a display text; SelectComboByValue and
            ' the Get* helpers read that value rather than the text.
            cboIFMode.Items.Add(New clsItemForList(UPIPageModes.Analog, "Analog"))
            cboIFMode.Items.Add(New clsItemForList(UPIPageModes.Nortavio, "Nortavio"))
            cboIFMode.SelectedIndex = 0
        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboIFMode.EndUpdate()
        End Try

        Try
            cboDialToneType.BeginUpdate()
            cboDialToneType.Items.Clear()
            cboDialToneType.Items.Add(New clsItemForList(UPIDialToneTypes.Standard, "Standard"))
            cboDialToneType.Items.Add(New clsItemForList(UPIDialToneTypes.Alternate, "Alternate"))
            cboDialToneType.SelectedIndex = 0
        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboDialToneType.EndUpdate()
        End Try

        Try
            cboPageVolume.BeginUpdate()
            cboPageVolume.Items.Clear()
            ' Page volume items carry string values; LoadValues matches them with
            ' CStr(Rec.PageVolume) and SaveData converts the selection back to Double, so both
            ' conversions must produce the same text.
            cboPageVolume.Items.Add(New clsItemForStrList(CStr(UPI_PAGE_VOLUME_LOW), "Low"))
            cboPageVolume.Items.Add(New clsItemForStrList(CStr(UPI_PAGE_VOLUME_HIGH), "High"))
            cboPageVolume.SelectedIndex = 0
        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboPageVolume.EndUpdate()
        End Try

        Try
            cboStoreForward.BeginUpdate()
            cboStoreForward.Items.Clear()
            cboStoreForward.Items.Add(New clsItemForList(StoreFwdTypes.Live, "Live"))
            cboStoreForward.Items.Add(New clsItemForList(StoreFwdTypes.StoreAndPlay, "Store and Play"))
            cboStoreForward.SelectedIndex = 0
        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboStoreForward.EndUpdate()
        End Try

        Try
            cboPotsPriority.BeginUpdate()
            cboPotsPriority.Items.Clear()
            ' Priority values are 20, 35 and 50; SaveData's fallback of 35 for
            ' non-store-and-forward paging is the Medium entry.
            cboPotsPriority.Items.Add(New clsItemForList(20, "Low"))
            cboPotsPriority.Items.Add(New clsItemForList(35, "Medium"))
            cboPotsPriority.Items.Add(New clsItemForList(50, "High"))
            cboPotsPriority.SelectedIndex = 0
        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboPotsPriority.EndUpdate()
        End Try
        Dim ThisItem As Integer
        Try
            cboForwardRepeat.BeginUpdate()
            cboForwardRepeat.Items.Clear()
            ' These combos hold raw integers rather than list items; SaveData reads them back with
            ' CInt(SelectedItem.ToString) and LoadValues selects them with SelectComboValue.
            For ThisItem = 0 To 5
                cboForwardRepeat.Items.Add(ThisItem)
            Next
            cboForwardRepeat.SelectedIndex = 0
        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboForwardRepeat.EndUpdate()
        End Try

        Try
            cboInterPageDelay.BeginUpdate()
            cboInterPageDelay.Items.Clear()
            ' Inter-page delay offers 1 to 10; SaveData's fallback of 1 is the first entry.
            For ThisItem = 1 To 10
                cboInterPageDelay.Items.Add(ThisItem)
            Next
            cboInterPageDelay.SelectedIndex = 0
        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboInterPageDelay.EndUpdate()
        End Try

        Try
            cboDTMFDigits.BeginUpdate()
            cboDTMFDigits.Items.Clear()
            ' DTMF digits offers 1 to 11; SaveData's fallback of 3 lies in this range.
            For ThisItem = 1 To 11
                cboDTMFDigits.Items.Add(ThisItem)
            Next
            cboDTMFDigits.SelectedIndex = 0
        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboDTMFDigits.EndUpdate()
        End Try

        Try
            cboDelayAfterDTMF.BeginUpdate()
            cboDelayAfterDTMF.Items.Clear()
            ' Delay after DTMF offers 0 to 20; SaveData's fallback of 2 lies in this range.
            For ThisItem = 0 To 20
                cboDelayAfterDTMF.Items.Add(ThisItem)
            Next
            cboDelayAfterDTMF.SelectedIndex = 0
        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboDelayAfterDTMF.EndUpdate()
        End Try

        ' The FXS routing list has four choices, including page input with SIP fallback.
        Try
            cboFXSRPDest.BeginUpdate()
            cboFXSRPDest.Items.Clear()
            cboFXSRPDest.Items.Add(New clsItemForList(RPDestTypes.SIP_Only, "SIP Only"))
            cboFXSRPDest.Items.Add(New clsItemForList(RPDestTypes.PageInput_Only, "FXS Page Input Only"))
            cboFXSRPDest.Items.Add(New clsItemForList(RPDestTypes.SIP_PageInput, "SIP, Fallback to FXS Page Input"))
            cboFXSRPDest.Items.Add(New clsItemForList(RPDestTypes.PageInput_SIP, "FXS Page Input, Fallback to SIP"))
            cboFXSRPDest.SelectedIndex = 0
        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboFXSRPDest.EndUpdate()
        End Try

        ' The FXO routing list has only three choices: there is no PageInput_SIP entry, so a
        ' stored FXORPDest of that value finds no item in LoadValues and the combo is cleared.
        Try
            cboFXORPDest.BeginUpdate()
            cboFXORPDest.Items.Clear()
            cboFXORPDest.Items.Add(New clsItemForList(RPDestTypes.SIP_Only, "SIP Only"))
            cboFXORPDest.Items.Add(New clsItemForList(RPDestTypes.PageInput_Only, "FXO Page Input Only"))
            cboFXORPDest.Items.Add(New clsItemForList(RPDestTypes.SIP_PageInput, "SIP, Fallback to FXO Page Input"))
            cboFXORPDest.SelectedIndex = 0
        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboFXORPDest.EndUpdate()
        End Try

        ' Ring timeout offers 0 ("None") and then 5 through 120. A stored 30 selects the entry
        ' "30", while a stored value such as 3 has no entry, leaving the combo unselected and
        ' LoadValues returning False.
        Try
            cboFXSRingTimeout.BeginUpdate()
            cboFXSRingTimeout.Items.Clear()
            cboFXSRingTimeout.Items.Add(New clsItemForList(0, "None"))
            For ThisItem = 5 To 120
                cboFXSRingTimeout.Items.Add(New clsItemForList(ThisItem, CStr(ThisItem)))
            Next
            cboFXSRingTimeout.SelectedIndex = 0
        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboFXSRingTimeout.EndUpdate()
        End Try

        ' Combo texts come from a defaults record with PageSource set in turn, so they read
        ' exactly like the SourceDesc shown in the text box for the same value.
        Dim DefaultSettings As dbHWSettings
        Try
            cboPageSource.BeginUpdate()
            cboPageSource.Items.Clear()
            DefaultSettings = New dbHWSettings
            Call InitDefaults(DefaultSettings)
            DefaultSettings.PageSource = HW_PageSource.FXO
            cboPageSource.Items.Add(New clsItemForList(DefaultSettings.PageSource, DefaultSettings.SourceDesc))
            DefaultSettings.PageSource = HW_PageSource.FXS
            cboPageSource.Items.Add(New clsItemForList(DefaultSettings.PageSource, DefaultSettings.SourceDesc))
            cboPageSource.SelectedIndex = 0
            ' Each combo sits one scaled pixel above and left of its text box so that it covers
            ' it; SetChangedState shows one or the other.
            cboPageSource.Top = txtPageSource.Top - m_Scaler.ScaleHeightByCurrent(1)
            cboPageSource.Left = txtPageSource.Left - m_Scaler.ScaleWidthByCurrent(1)
        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboPageSource.EndUpdate()
        End Try

        ' Built the same way as the page input list, with DestDesc supplying the display texts.
        Try
            cboPageDest.BeginUpdate()
            cboPageDest.Items.Clear()
            DefaultSettings = New dbHWSettings
            Call InitDefaults(DefaultSettings)
            DefaultSettings.PageDest = HW_PageDest.FXO
            cboPageDest.Items.Add(New clsItemForList(DefaultSettings.PageDest, DefaultSettings.DestDesc))
            DefaultSettings.PageDest = HW_PageDest.Speaker
            cboPageDest.Items.Add(New clsItemForList(DefaultSettings.PageDest, DefaultSettings.DestDesc))
            cboPageDest.SelectedIndex = 0
            cboPageDest.Top = txtPageDest.Top - m_Scaler.ScaleHeightByCurrent(1)
            cboPageDest.Left = txtPageDest.Left - m_Scaler.ScaleWidthByCurrent(1)
        Catch ex As Exception
            InitializeControls = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboPageDest.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' With InitForDevice True, the hardware settings, box record, feature set and capability flags
    ''' are reread before the paging record; with False, only the paging record is reloaded. Missing
    ''' records are replaced by defaults so the form stays usable, but the result is then False.
    ''' </summary>
    Public Function LoadData(ByVal InitForDevice As Boolean) As Boolean
        Dim PrevIgnoreClicks As Boolean
        Try
            LoadData = True
            PrevIgnoreClicks = m_IgnoreClicks
            ' The guard stays raised for the whole load and is restored to its earlier value in
            ' Finally.
            m_IgnoreClicks = True

            If InitForDevice Then
                Dim BoxRec As dbBox = Nothing
                Dim ValidDevice As Boolean = False
                Try
                    ' Everything derived from the device is reset before reading, so a failed
                    ' lookup leaves the flags False and m_DevType at -1.
                    m_DevType = -1
                    m_NumAudioChannels = 0
                    m_VersObj = Nothing
                    m_FeatSet = Nothing
                    m_HWSettings = Nothing
                    m_HasValGateway = False
                    m_HasFXOOutOrig = False
                    m_HasFXOOutVolume = False
                    m_HasDialToneType = False
                    m_HasAutoDTMF = False

                    m_IsSample = DeviceInfo.IsSampleDevice(m_MacNum)
                    ' A device with no stored hardware settings gets a defaults record carrying
                    ' its MAC, so the dependent helpers still have something to test.
                    If dbAccess.HWSettings_GetItem(m_MacNum, m_HWSettings) = False Then
                        m_HWSettings = New dbHWSettings
                        Call InitDefaults(m_HWSettings)
                        m_HWSettings.MacNum = m_MacNum
                    End If
                    txtPageSource.Text = m_HWSettings.SourceDesc
                    txtPageDest.Text = m_HWSettings.DestDesc
                    txtMusicVolume.Text = CStr(m_HWSettings.MusicVolume)
                    txtAlertVolume.Text = CStr(m_HWSettings.AlertVolume)
                    ' These selections feed the sample-device choosers; a value with no matching
                    ' item clears the combo.
                    If SelectComboByValue(cboPageSource, m_HWSettings.PageSource) = False Then cboPageSource.SelectedIndex = -1
                    If SelectComboByValue(cboPageDest, m_HWSettings.PageDest) = False Then cboPageDest.SelectedIndex = -1

                    ' Without the box record there is no device type or version, so ValidDevice
                    ' stays False and SetMainControlStates hides the main group box and buttons.
                    If dbAccess.Boxes_GetItem(BoxRec, m_MacNum) = False Then
                        LoadData = False
                    Else
                        m_DevType = BoxRec.DevType
                        m_VersObj = BoxRec.GetVersion
                        m_NumAudioChannels = BoxRec.Channels

                        ' Requests the global and gateway feature groups plus four individual
                        ' features, which covers every HasFeature check below.
                        Dim ListOfTypes As List(Of FeatureTypes) = DeviceInfo.GetFeatureTypesForGroups(New List(Of FeatureGroups) From {FeatureGroups.GlobalVals, FeatureGroups.ValGateway})
                        ListOfTypes.Add(FeatureTypes.ValGateway_Main)
                        ListOfTypes.Add(FeatureTypes.GB_DialToneType)
                        ListOfTypes.Add(FeatureTypes.GB_AutoDTMFDes)
                        ListOfTypes.Add(FeatureTypes.GB_FXOOutVolume)
                        If dbAccess.Features_GetDeviceSet(m_FeatSet, m_MacNum, ListOfTypes, False) = False Then
                            LoadData = False
                        Else
                            ValidDevice = True
                            ' Each flag combines the device type's definition with the stored
                            ' feature set and firmware version.
                            m_HasValGateway = DEVINFO(m_DevType).ValGateway_Main.HasFeature(m_FeatSet, m_VersObj)
                            m_HasFXOOutOrig = DEVINFO(m_DevType).FXOOutOrig.HasFeature(m_FeatSet, m_VersObj)
                            m_HasFXOOutVolume = DEVINFO(m_DevType).FXOOutVolume.HasFeature(m_FeatSet, m_VersObj)
                            m_HasDialToneType = DEVINFO(m_DevType).DialToneType.HasFeature(m_FeatSet, m_VersObj)
                            m_HasAutoDTMF = DEVINFO(m_DevType).AutoDTMFDes.HasFeature(m_FeatSet, m_VersObj)
                        End If
                    End If
                Catch
                    LoadData = False
                Finally
                    ' Runs even when a lookup failed or threw, so control visibility always
                    ' reflects the flags as they were left.
                    cboIFMode.Enabled = m_HasValGateway
                    chkFXOOutCIDWait.Visible = FXOOutCIDWaitAllowed()
                    Dim AllowDelay As Boolean = FXOOutHookDelayAllowed()
                    lblFXOOutHookDelay.Visible = AllowDelay
                    txtFXOOutHookDelay.Visible = AllowDelay
                    Dim AllowAuto As Boolean = AutoDTMFAllowed()
                    lblAutoDTMF.Visible = AllowAuto
                    txtAutoDTMF.Visible = AllowAuto
                    lblDialToneType.Visible = m_HasDialToneType
                    cboDialToneType.Visible = m_HasDialToneType
                    Call SetMainControlStates(ValidDevice)
                End Try
            End If

            Dim Rec As dbUPIProps = Nothing
            ' A missing paging record still loads defaults into the controls, but the load is
            ' reported as failed.
            If dbAccess.UPIProps_GetItem(m_MacNum, Rec) = False Then
                LoadData = False
                Rec = New dbUPIProps
                Call InitDefaults(Rec)
                Rec.MacNum = m_MacNum
            End If
            If Me.LoadValues(Rec) = False Then LoadData = False
        Catch ex As Exception
            LoadData = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' Loading fills controls programmatically, so any pending-changes state is cleared
            ' afterwards, and the hardware text boxes lose their selection.
            Call SetChangedState(False)
            Call DeselectHardwareText()
            m_IgnoreClicks = PrevIgnoreClicks
        End Try
    End Function

    ''' <summary>
    ''' Copies the record into the controls. Any combo without a matching item is cleared and the
    ''' result becomes False, but loading continues. The guard is not raised here, so callers decide
    ''' whether the updates count as edits. Finally recomputes every dependent panel even after an
    ''' error.
    ''' </summary>
    Private Function LoadValues(ByVal Rec As dbUPIProps) As Boolean
        LoadValues = True
        Try
            ' Timeout handling below reads the hardware settings, so a defaults record is
            ' substituted if none is loaded yet.
            If m_HWSettings Is Nothing Then
                m_HWSettings = New dbHWSettings
                Call InitDefaults(m_HWSettings)
                m_HWSettings.MacNum = m_MacNum
            End If
            ' A timeout box is editable only when the hardware timeout mode is
            ' PhoneTimeouts.Timeout; SaveData and VerifyData apply the same test.
            If m_HWSettings.AbsoluteTimeout = PhoneTimeouts.Timeout Then
                txtAbsoluteTimeout.Enabled = True
            Else
                txtAbsoluteTimeout.Enabled = False
            End If
            If m_HWSettings.SilenceTimeout = PhoneTimeouts.Timeout Then
                txtSilenceTimeout.Enabled = True
            Else
                txtSilenceTimeout.Enabled = False
            End If

            txtPassCode.Text = Rec.PassCode
            txtPageSecCode.Text = Rec.PageSecCode
            ' The seconds shown depend on the hardware timeout mode passed to the record.
            txtAbsoluteTimeout.Text = CStr(Rec.AbsoluteSecs(m_HWSettings.AbsoluteTimeout))
            txtSilenceTimeout.Text = CStr(Rec.SilenceSecs(m_HWSettings.SilenceTimeout))
            txtAutoDTMF.Text = Rec.AutoDTMF
            txtFXOAutoDest.Text = Rec.FXOAutoDest
            txtFXOOutHookDelay.Text = CStr(Rec.FXOOutHookDelay)

            chkCustomPageSound.Checked = Rec.CustomPageSound
            chkPrePageAlertTone.Checked = Rec.PrePageAlertTone
            chkDTMFSignaling.Checked = Rec.DTMFSignaling
            chkFXOOutCIDWait.Checked = Rec.FXOOutCIDWait

            ' The range check keeps out-of-range stored levels from being assigned to the slider;
            ' for example, a stored 40 shows as 0.
            Dim CurrRecHwLevel As Integer = Rec.FXOOutRecVol
            If CurrRecHwLevel >= tbRecVol.Minimum And CurrRecHwLevel <= tbRecVol.Maximum Then
                tbRecVol.Value = CurrRecHwLevel
            Else
                tbRecVol.Value = 0
            End If
            Dim CurrXmtHwLevel As Integer = Rec.FXOOutXmtVol
            If CurrXmtHwLevel >= tbXmtVol.Minimum And CurrXmtHwLevel <= tbXmtVol.Maximum Then
                tbXmtVol.Value = CurrXmtHwLevel
            Else
                tbXmtVol.Value = 0
            End If

            If SelectStrComboByValue(cboPageVolume, CStr(Rec.PageVolume)) = False Then
                LoadValues = False
                cboPageVolume.SelectedIndex = -1
            End If

            If SelectComboValue(cboForwardRepeat, Rec.ForwardRepeat) = False Then
                LoadValues = False
                cboForwardRepeat.SelectedIndex = -1
            End If
            If SelectComboValue(cboInterPageDelay, Rec.InterPageDelay) = False Then
                LoadValues = False
                cboInterPageDelay.SelectedIndex = -1
            End If
            If SelectComboValue(cboDTMFDigits, Rec.DTMFDigits) = False Then
                LoadValues = False
                cboDTMFDigits.SelectedIndex = -1
            End If
            If SelectComboValue(cboDelayAfterDTMF, Rec.DelayAfterDTMF) = False Then
                LoadValues = False
                cboDelayAfterDTMF.SelectedIndex = -1
            End If

            If SelectComboByValue(cboPotsPriority, Rec.PotsPriority) = False Then
                LoadValues = False
                cboPotsPriority.SelectedIndex = -1
            End If
            If SelectComboByValue(cboStoreForward, Rec.StoreForward) = False Then
                LoadValues = False
                cboStoreForward.SelectedIndex = -1
            End If
            If SelectComboByValue(cboFXSRingTimeout, Rec.FXSRingTimeout) = False Then
                LoadValues = False
                cboFXSRingTimeout.SelectedIndex = -1
            End If
            If SelectComboByValue(cboFXSRPDest, Rec.FXSRPDest) = False Then
                LoadValues = False
                cboFXSRPDest.SelectedIndex = -1
            End If
            If SelectComboByValue(cboFXORPDest, Rec.FXORPDest) = False Then
                LoadValues = False
                cboFXORPDest.SelectedIndex = -1
            End If
            If SelectComboByValue(cboDialToneType, Rec.DialToneType) = False Then
                LoadValues = False
                cboDialToneType.SelectedIndex = -1
            End If

            ' Without the gateway feature the mode combo is disabled and forced to Analog,
            ' whatever IFMode the record holds.
            If m_HasValGateway Then
                If SelectComboByValue(cboIFMode, Rec.IFMode) = False Then
                    LoadValues = False
                    cboIFMode.SelectedIndex = -1
                End If
            Else
                If SelectComboByValue(cboIFMode, UPIPageModes.Analog) = False Then
                    LoadValues = False
                    cboIFMode.SelectedIndex = -1
                End If
            End If
        Catch ex As Exception
            LoadValues = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' The volume labels are set first, then every visibility rule, so the panels match the
            ' loaded values even if loading threw part-way through.
            Call SetVolumeLabel(tbRecVol, lblRecValue)
            Call SetVolumeLabel(tbXmtVol, lblXmtValue)
            Call SetVolumeStates()
            Call SetDTMFSignalingState()
            Call SetDTMFPanelState()
            Call SetPagingMethodState()
            Call SetCustomUploadState()
            Call SetRPDestState()
        End Try
    End Function

    ' save data to database
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
        ' Starts from the stored record, or defaults, so fields whose controls are hidden keep
        ' their stored values. Features the device lacks are reset to fixed values, and only
        ' allowed controls overwrite the rest. MsgShown tells the caller whether validation
        ' already displayed a message.
        Dim Goodtogo As Boolean = True
        Dim SaveComplete As Boolean = False
        Dim TransName As String = ""
        Dim NewRec As dbUPIProps = Nothing
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            MsgShown = False

            ' Nothing edited counts as a successful save with no database access.
            If m_InfoChanged = False Then
                SaveComplete = True
                Call SetChangedState(False)
                Return SaveComplete
            End If

            ' Validation failure returns False; VerifyData has already shown its message and set
            ' MsgShown.
            If (VerifyData(MsgShown) = False) Then
                Goodtogo = False
                Return SaveComplete
            End If

            If dbAccess.UPIProps_GetItem(m_MacNum, NewRec) = False Then
                NewRec = New dbUPIProps
                Call InitDefaults(NewRec)
                NewRec.MacNum = m_MacNum
            End If

            ' IFMode is the enum default when the device lacks the gateway feature, because
            ' GetPagingMode returns Nothing in that case.
            NewRec.IFMode = GetPagingMode()
            NewRec.StoreForward = GetPagingMethod()
            NewRec.PassCode = txtPassCode.Text
            NewRec.PageSecCode = txtPageSecCode.Text
            NewRec.PrePageAlertTone = chkPrePageAlertTone.Checked
            NewRec.CustomPageSound = chkCustomPageSound.Checked

            ' If the page output is not the speaker, the stored page volume is left unchanged.
            If PageVolumeAllowed() Then
                If cboPageVolume.SelectedItem Is Nothing = False Then
                    NewRec.PageVolume = CType(CType(cboPageVolume.SelectedItem, clsItemForStrList).ItemVal, Double)
                End If
            End If

            ' The two branches differ: without the feature the levels are forced to 0, while with
            ' the feature but a non-FXO output the stored levels are kept.
            If m_HasFXOOutVolume = False Then
                NewRec.FXOOutRecVol = 0
                NewRec.FXOOutXmtVol = 0
            Else
                If FXOOutVolumeAllowed() Then
                    NewRec.FXOOutRecVol = tbRecVol.Value
                    NewRec.FXOOutXmtVol = tbXmtVol.Value
                End If
            End If

            ' Without the dial tone feature the type is forced to Standard.
            If m_HasDialToneType = False Then
                NewRec.DialToneType = UPIDialToneTypes.Standard
            Else
                If cboDialToneType.SelectedItem Is Nothing = False Then
                    NewRec.DialToneType = CType(cboDialToneType.SelectedItem, clsItemForList).ItemVal
                End If
            End If

            ' Without the feature the auto DTMF string is cleared; with the feature but a non-FXO
            ' output the stored string is kept.
            If m_HasAutoDTMF = False Then
                NewRec.AutoDTMF = ""
            Else
                If AutoDTMFAllowed() Then NewRec.AutoDTMF = txtAutoDTMF.Text
            End If

            If m_HasFXOOutOrig = False Then
                NewRec.FXOOutCIDWait = False
            Else
                If FXOOutCIDWaitAllowed() Then NewRec.FXOOutCIDWait = chkFXOOutCIDWait.Checked
            End If

            ' Without the feature the delay goes back to DEF_UPI_FXO_OUT_HOOK_DELAY. Otherwise
            ' CInt reads text that VerifyData has already trimmed, defaulted when empty and
            ' range-checked.
            If m_HasFXOOutOrig = False Then
                NewRec.FXOOutHookDelay = DEF_UPI_FXO_OUT_HOOK_DELAY
            Else
                If FXOOutHookDelayAllowed() Then NewRec.FXOOutHookDelay = CInt(txtFXOOutHookDelay.Text)
            End If

            ' Typed timeouts are taken only in the Timeout hardware mode, and other modes store 0.
            ' The boxes already hold normalised digits because VerifyData replaces an empty box
            ' with "0".
            If (m_HWSettings Is Nothing = False) Then
                If (m_HWSettings.AbsoluteTimeout = PhoneTimeouts.Timeout) Then
                    NewRec.AbsoluteTimeout = CInt(txtAbsoluteTimeout.Text)
                Else
                    NewRec.AbsoluteTimeout = 0
                End If
                If (m_HWSettings.SilenceTimeout = PhoneTimeouts.Timeout) Then
                    NewRec.SilenceTimeout = CInt(txtSilenceTimeout.Text)
                Else
                    NewRec.SilenceTimeout = 0
                End If
            End If

            ' Paging that is not store-and-forward resets the store-and-forward fields to fixed
            ' values: 0 repeats, a delay of 1, priority 35, DTMF off with 3 digits and a delay of
            ' 2.
            If NewRec.StoreForward <> StoreFwdTypes.StoreAndPlay Then
                NewRec.ForwardRepeat = 0
                NewRec.InterPageDelay = 1
                NewRec.PotsPriority = 35
                NewRec.DTMFSignaling = False
                NewRec.DTMFDigits = 3
                NewRec.DelayAfterDTMF = 2
            Else
                If cboForwardRepeat.SelectedItem Is Nothing = False Then
                    NewRec.ForwardRepeat = CInt(cboForwardRepeat.SelectedItem.ToString)
                End If
                If cboInterPageDelay.SelectedItem Is Nothing = False Then
                    NewRec.InterPageDelay = CInt(cboInterPageDelay.SelectedItem.ToString)
                End If
                If cboPotsPriority.SelectedItem Is Nothing = False Then
                    NewRec.PotsPriority = CType(cboPotsPriority.SelectedItem, clsItemForList).ItemVal
                End If
                ' DTMF settings are kept only under the same rule that shows the DTMF panel,
                ' evaluated on the mode and method just written into the record.
                If DTMFValuesAllowed(NewRec.IFMode, NewRec.StoreForward) = False Then
                    NewRec.DTMFSignaling = False
                    NewRec.DTMFDigits = 3
                    NewRec.DelayAfterDTMF = 2
                Else
                    NewRec.DTMFSignaling = chkDTMFSignaling.Checked
                    If NewRec.DTMFSignaling = False Then
                        NewRec.DTMFDigits = 3
                        NewRec.DelayAfterDTMF = 2
                    Else
                        If cboDTMFDigits.SelectedItem Is Nothing = False Then
                            NewRec.DTMFDigits = CInt(cboDTMFDigits.SelectedItem.ToString)
                        End If
                        If cboDelayAfterDTMF.SelectedItem Is Nothing = False Then
                            NewRec.DelayAfterDTMF = CInt(cboDelayAfterDTMF.SelectedItem.ToString)
                        End If
                    End If
                End If
            End If

            ' Without the originate feature, both routes fall back to SIP_Only, the ring timeout
            ' to 30 and the auto destination to empty.
            If m_HasFXOOutOrig = False Then
                NewRec.FXSRPDest = RPDestTypes.SIP_Only
                NewRec.FXORPDest = RPDestTypes.SIP_Only
                NewRec.FXSRingTimeout = 30
                NewRec.FXOAutoDest = ""
            Else
                ' FXS routing is tested first, and the two helpers need different page inputs, so
                ' at most one side is written; the other side keeps its stored values.
                If FXSRPDestAllowed(NewRec.IFMode) Then
                    If cboFXSRPDest.SelectedItem Is Nothing = False Then
                        NewRec.FXSRPDest = CType(cboFXSRPDest.SelectedItem, clsItemForList).ItemVal
                        If FXSRingTimeoutAllowed(NewRec.FXSRPDest) Then
                            If cboFXSRingTimeout.SelectedItem Is Nothing = False Then
                                NewRec.FXSRingTimeout = CType(cboFXSRingTimeout.SelectedItem, clsItemForList).ItemVal
                            End If
                        Else
                            NewRec.FXSRingTimeout = 30
                        End If
                    End If
                ElseIf FXORPDestAllowed(NewRec.IFMode) Then
                    If cboFXORPDest.SelectedItem Is Nothing = False Then
                        NewRec.FXORPDest = CType(cboFXORPDest.SelectedItem, clsItemForList).ItemVal
                        If FXOAutoDestAllowed(NewRec.FXORPDest) Then
                            NewRec.FXOAutoDest = txtFXOAutoDest.Text
                        Else
                            NewRec.FXOAutoDest = ""
                        End If
                    End If
                End If
            End If

            ' The record write and the update-required flag are committed together, and any
            ' failure rolls both back. The pending state and the main form's update marker change
            ' only after the commit succeeds.
            If Goodtogo = True Then
                If dbAccess.Transaction_Begin(TransName) = False Then
                    Goodtogo = False
                Else
                    If Goodtogo = True Then
                        If dbAccess.UPIProps_AddEdit(NewRec) = False Then Goodtogo = False
                    End If
                    If Goodtogo = True Then
                        If dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False Then Goodtogo = False
                    End If

                    If Goodtogo = False Then
                        dbAccess.Transaction_Rollback()
                    Else
                        ' We are all done...commit transaction
                        SaveComplete = dbAccess.Transaction_Commit()
                        If SaveComplete Then
                            Call SetChangedState(False)
                            Call frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' An exception anywhere above also attempts a rollback of the named transaction; the
            ' result stays False.
            dbAccess.Transaction_Rollback(TransName)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
        Return SaveComplete
    End Function

    ''' <summary>
    ''' Central switch for pending edits: it updates the main form, the Apply and Cancel buttons and
    ''' m_InfoChanged together. It also chooses between the hardware combos and text boxes, which is
    ''' why it runs on every edit.
    ''' </summary>
    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
        Try
            frmMaine.DefInstance.SetChangesPending(ChangedState)
            cmdApply.Enabled = ChangedState
            cmdCancel.Enabled = ChangedState
            m_InfoChanged = ChangedState

            ' For example, a sample device with no pending edits shows the combos; once anything
            ' is edited the text boxes return, so hardware changes, which reload the form, cannot
            ' discard unsaved edits.
            Dim ShowChoosers As Boolean = m_IsSample And ChangedState = False
            cboPageSource.Visible = ShowChoosers
            cboPageDest.Visible = ShowChoosers
            txtPageSource.Visible = Not ShowChoosers
            txtPageDest.Visible = Not ShowChoosers

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Sub SetCustomUploadState()
        Try
            cmdUpload.Enabled = chkCustomPageSound.Checked
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The panel starts hidden and is set in Finally, so an error while evaluating the rule hides
    ''' it.
    ''' </summary>
    Private Sub SetDTMFPanelState()
        Dim ShowPanel As Boolean = False
        Try
            Dim PageMode As UPIPageModes = GetPagingMode()
            Dim PageMethod As StoreFwdTypes = GetPagingMethod()
            ShowPanel = DTMFValuesAllowed(PageMode, PageMethod)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            PanelDTMF.Visible = ShowPanel
        End Try
    End Sub

    ''' <summary>
    ''' Only visibility changes here; SaveData separately ignores the digit and delay values when
    ''' signaling is off.
    ''' </summary>
    Private Sub SetDTMFSignalingState()
        Try
            Dim ShowDTMFOptions As Boolean = chkDTMFSignaling.Checked
            lblDTMFDigits.Visible = ShowDTMFOptions
            lblDelayAfterDTMF.Visible = ShowDTMFOptions
            cboDTMFDigits.Visible = ShowDTMFOptions
            cboDelayAfterDTMF.Visible = ShowDTMFOptions
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the main settings and the buttons when LoadData could not identify the device.
    ''' </summary>
    Private Sub SetMainControlStates(ByVal AllowControls As Boolean)
        Try
            GroupBoxMain.Visible = AllowControls
            PanelButtons.Visible = AllowControls
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SetPagingMethodState()
        Try
            ' An empty selection yields the enum default, which hides the store-and-forward panel
            ' unless that default is StoreAndPlay.
            If GetPagingMethod() = StoreFwdTypes.StoreAndPlay Then
                PanelStoreForward.Visible = True
            Else
                PanelStoreForward.Visible = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Three mutually exclusive layouts: FXS routing with its ring timeout, FXO routing with its
    ''' auto destination, or no routing controls. The FXS test comes first, matching SaveData and
    ''' VerifyData.
    ''' </summary>
    Private Sub SetRPDestState()
        Try
            Dim CurrMode As UPIPageModes = GetPagingMode()
            Dim DestType As RPDestTypes
            If FXSRPDestAllowed(CurrMode) Then
                lblRPDest.Visible = True
                cboFXSRPDest.Visible = True
                cboFXORPDest.Visible = False
                lblFXOAutoDest.Visible = False
                txtFXOAutoDest.Visible = False
                If cboFXSRPDest.SelectedItem Is Nothing Then
                    ' With no selection, DestType is the enum default and the dependent field's
                    ' visibility follows that value.
                    DestType = Nothing
                Else
                    DestType = CType(CType(cboFXSRPDest.SelectedItem, clsItemForList).ItemVal, RPDestTypes)
                End If
                Dim AllowTimeout As Boolean = FXSRingTimeoutAllowed(DestType)
                lblFXSRingTimeout.Visible = AllowTimeout
                cboFXSRingTimeout.Visible = AllowTimeout
            ElseIf FXORPDestAllowed(CurrMode) Then
                lblRPDest.Visible = True
                cboFXORPDest.Visible = True
                cboFXSRPDest.Visible = False
                lblFXSRingTimeout.Visible = False
                cboFXSRingTimeout.Visible = False
                If cboFXORPDest.SelectedItem Is Nothing Then
                    DestType = Nothing
                Else
                    DestType = CType(CType(cboFXORPDest.SelectedItem, clsItemForList).ItemVal, RPDestTypes)
                End If
                Dim AllowDest As Boolean = FXOAutoDestAllowed(DestType)
                lblFXOAutoDest.Visible = AllowDest
                txtFXOAutoDest.Visible = AllowDest
            Else
                lblRPDest.Visible = False
                cboFXSRPDest.Visible = False
                lblFXSRingTimeout.Visible = False
                cboFXSRingTimeout.Visible = False
                cboFXORPDest.Visible = False
                lblFXOAutoDest.Visible = False
                txtFXOAutoDest.Visible = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Positive levels get an explicit sign: 5 shows as "+5", -12 as "-12" and 0 as "0".
    ''' </summary>
    Private Sub SetVolumeLabel(ByVal tBar As TrackBar, ByVal lblValue As Label)
        Try
            Dim CurrValue As Integer = tBar.Value
            If CurrValue <= 0 Then
                lblValue.Text = CStr(CurrValue)
            Else
                lblValue.Text = "+" + CStr(CurrValue)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The page volume and FXO output volume panels follow the same rules that SaveData uses when
    ''' deciding whether to read them.
    ''' </summary>
    Private Sub SetVolumeStates()
        Try
            If PageVolumeAllowed() Then
                PanelPageVolume.Visible = True
            Else
                PanelPageVolume.Visible = False
            End If
            If FXOOutVolumeAllowed() Then
                PanelOutVolumes.Visible = True
            Else
                PanelOutVolumes.Visible = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses image size from the scaler; ScaleControl calls it again after every rescale.
    ''' </summary>
    Private Sub SetupButtonImages()
        Try
            If m_Scaler.UseLargeImages Then
                cmdApply.Image = My.Resources.ApplyLarge
                cmdCancel.Image = My.Resources.CancelLarge
            Else
                cmdApply.Image = My.Resources.ApplySmall
                cmdCancel.Image = My.Resources.CancelSmall
            End If
        Catch ex As Exception
            ' this catches Designer errors  
            ' InitializeComponent().
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' verifies all data input on form.
    ' Optionally pops up messagebox if there is a problem.
    ' depending on result parameter, sets focus on
    ' appropriate control.
    ' - returns true if data on form is sane
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        ' The checks run in a fixed order, and each is skipped once ErrMsg is set, so only the
        ' first problem is reported. Valid text fields are rewritten in trimmed, normalised form,
        ' which SaveData relies on when it calls CInt.
        Dim TheControl As Control = Nothing
        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            VerifyData = False
            MsgShown = False
            Dim ErrMsg As String = ""

            If ErrMsg = "" And MsgShown = False Then
                If m_HasValGateway = True And cboIFMode.SelectedItem Is Nothing Then
                    ErrMsg = "A valid 'Paging Mode' must be selected."
                    TheControl = cboIFMode
                End If
            End If
            ' Read once and shared by both routing checks below, so validation follows the same
            ' branch as SaveData.
            Dim CurrMode As UPIPageModes = GetPagingMode()

            If ErrMsg = "" And MsgShown = False Then
                If cboStoreForward.SelectedItem Is Nothing Then
                    ErrMsg = "A valid 'Paging Method' must be selected."
                    TheControl = cboStoreForward
                End If
            End If

            If ErrMsg = "" And MsgShown = False Then
                If (m_HWSettings Is Nothing = False) Then
                    If (m_HWSettings.AbsoluteTimeout = PhoneTimeouts.Timeout) Then
                        Dim AllOk As Boolean = False
                        Dim txtData As String = Trim(txtAbsoluteTimeout.Text)
                        ' An empty absolute timeout is accepted and written back as "0".
                        If txtData.Length = 0 Then
                            AllOk = True
                            txtAbsoluteTimeout.Text = "0"
                        Else
                            ' Digits are reparsed and written back without leading zeros; for
                            ' example, "0120" becomes "120", which is inside 0 to 3600.
                            If AllDigits(txtData) Then
                                Dim CurrValue As Integer = CInt(txtData)
                                txtAbsoluteTimeout.Text = CStr(CurrValue)
                                If CurrValue >= 0 And CurrValue <= 3600 Then AllOk = True
                            End If
                        End If
                        If AllOk = False Then
                            ErrMsg = "The 'Absolute Timeout' must be between 0 and 3600."
                            TheControl = txtAbsoluteTimeout
                        End If
                    End If
                End If
            End If

            If ErrMsg = "" And MsgShown = False Then
                If (m_HWSettings Is Nothing = False) Then
                    If (m_HWSettings.SilenceTimeout = PhoneTimeouts.Timeout) Then
                        Dim AllOk As Boolean = False
                        Dim txtData As String = Trim(txtSilenceTimeout.Text)
                        ' Same handling as the absolute timeout, with an upper limit of 600.
                        If txtData.Length = 0 Then
                            AllOk = True
                            txtSilenceTimeout.Text = "0"
                        Else
                            If AllDigits(txtData) Then
                                Dim CurrValue As Integer = CInt(txtData)
                                txtSilenceTimeout.Text = CStr(CurrValue)
                                If CurrValue >= 0 And CurrValue <= 600 Then AllOk = True
                            End If
                        End If
                        If AllOk = False Then
                            ErrMsg = "The 'Silence Timeout' must be between 0 and 600."
                            TheControl = txtSilenceTimeout
                        End If
                    End If
                End If
            End If

            If ErrMsg = "" And MsgShown = False Then
                Dim AllOk As Boolean = False
                Dim txtData As String = Trim(txtPassCode.Text)
                ' The admin passcode must be 1 to 10 characters after trimming, all digits; an
                ' empty passcode is rejected.
                If (txtData.Length >= 1) And (txtData.Length <= 10) Then
                    If AllDigits(txtData) Then AllOk = True
                End If
                If AllOk Then
                    txtPassCode.Text = txtData
                Else
                    ErrMsg = "The 'Phone Admin Passcode' is not valid."
                    TheControl = txtPassCode
                End If
            End If

            If ErrMsg = "" And MsgShown = False Then
                Dim AllOk As Boolean = False
                Dim txtData As String = Trim(txtPageSecCode.Text)
                ' The page security code is limited to 10 characters and must pass AllDigits.
                If (txtData.Length >= 0) And (txtData.Length <= 10) Then
                    If AllDigits(txtData) Then AllOk = True
                End If
                If AllOk Then
                    txtPageSecCode.Text = txtData
                Else
                    ErrMsg = "The 'Page Security Code' is not valid."
                    TheControl = txtPageSecCode
                End If
            End If

            If ErrMsg = "" And MsgShown = False Then
                ' The auto DTMF string is checked only when the field is allowed; otherwise
                ' SaveData keeps or clears it without reading the box.
                If AutoDTMFAllowed() Then
                    Dim txtData As String = Trim(txtAutoDTMF.Text)
                    If AllDTMFDigits(txtData, True) Then
                        txtAutoDTMF.Text = txtData
                    Else
                        ErrMsg = "The Auto DTMF setting can only contain the following characters:  0-9 * # ,"
                        TheControl = txtAutoDTMF
                    End If
                End If
            End If

            If ErrMsg = "" And MsgShown = False Then
                If FXOOutHookDelayAllowed() Then
                    Dim AllOk As Boolean = False
                    Dim txtData As String = Trim(txtFXOOutHookDelay.Text)
                    ' An empty on-hook delay is replaced by the default value rather than
                    ' rejected.
                    If txtData.Length = 0 Then
                        AllOk = True
                        txtFXOOutHookDelay.Text = CStr(DEF_UPI_FXO_OUT_HOOK_DELAY)
                    Else
                        If AllDigits(txtData) Then
                            Dim CurrValue As Integer = CInt(txtData)
                            txtFXOOutHookDelay.Text = CStr(CurrValue)
                            If CurrValue >= UPI_HOOK_DELAY_MIN And CurrValue <= UPI_HOOK_DELAY_MAX Then AllOk = True
                        End If
                    End If
                    If AllOk = False Then
                        ErrMsg = "The Onhook Duration must be between " + CStr(UPI_HOOK_DELAY_MIN) + " and " + CStr(UPI_HOOK_DELAY_MAX) + "."
                        TheControl = txtFXOOutHookDelay
                    End If
                End If
            End If

            If ErrMsg = "" And MsgShown = False Then
                ' Routing is validated under the same precedence as SetRPDestState and SaveData:
                ' FXS first, then FXO.
                If FXSRPDestAllowed(CurrMode) Then
                    If cboFXSRPDest.SelectedItem Is Nothing Then
                        ' The error text reuses the routing label's caption with its colon
                        ' removed.
                        ErrMsg = Replace(lblRPDest.Text, ":", "")
                        ErrMsg = "A valid value must be selected for the " + ErrMsg + "."
                        TheControl = cboFXSRPDest
                    Else
                        Dim DestType As RPDestTypes = CType(CType(cboFXSRPDest.SelectedItem, clsItemForList).ItemVal, RPDestTypes)
                        If FXSRingTimeoutAllowed(DestType) Then
                            If cboFXSRingTimeout.SelectedItem Is Nothing Then
                                ErrMsg = "A value must be selected for the FXS Input Ring Timeout."
                                TheControl = cboFXSRingTimeout
                            End If
                        End If
                    End If
                ElseIf FXORPDestAllowed(CurrMode) Then
                    If cboFXORPDest.SelectedItem Is Nothing Then
                        ErrMsg = Replace(lblRPDest.Text, ":", "")
                        ErrMsg = "A valid value must be selected for the " + ErrMsg + "."
                        TheControl = cboFXORPDest
                    Else
                        Dim DestType As RPDestTypes = CType(CType(cboFXORPDest.SelectedItem, clsItemForList).ItemVal, RPDestTypes)
                        If FXOAutoDestAllowed(DestType) Then
                            Dim txtData As String = Trim(txtFXOAutoDest.Text)
                            If AllDTMFDigits(txtData, True) Then
                                txtFXOAutoDest.Text = txtData
                            Else
                                ErrMsg = Replace(lblFXOAutoDest.Text, ":", "")
                                ErrMsg = "The " + ErrMsg + " can only contain the following characters:  0-9 * # ,"
                                TheControl = txtFXOAutoDest
                            End If
                        End If
                    End If
                End If
            End If

            If ErrMsg = "" And MsgShown = False Then
                ' everything checked out, so far so good...
                VerifyData = True
            Else
                ' something didn't work
                If MsgShown = False Then
                    MsgShown = True
                    ' The wait cursor is cleared before the message box opens, and focus moves to
                    ' the offending control only if it is enabled.
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                    MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                End If
                If TheControl Is Nothing = False Then
                    If TheControl.Enabled Then TheControl.Focus()
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Function
End Class
