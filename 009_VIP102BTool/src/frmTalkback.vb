' Edits the talkback settings (threshold, hold time, transmit delay and door time) of the one
' device keyed by MacNum. On load, LoadData fills the combos and overlays stored values from the
' database. User edits go through FieldChanged, which marks changes pending and re-evaluates the
' Defaults button. Apply and Copy go through ApplyChanges, then SaveData, then VerifyData, and
' then a single database transaction. m_IgnoreClicks must be set around every programmatic control
' change so that those changes are not counted as user edits, and MacNum must be assigned before
' the form loads.
Option Strict Off
Option Explicit On

Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipSearch

Friend Class frmTalkback
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Key for every database read and write; when empty, LoadData skips all lookups and the form
	''' shows defaults only.
	''' </summary>
	Private m_MacNum As String
	''' <summary>
	''' Mirrors the enabled state of Apply and Cancel; SaveData treats false as nothing to save and
	''' returns success at once.
	''' </summary>
	Private m_InfoChanged As Boolean
	''' <summary>
	''' True while code is setting control values, so that FieldChanged ignores the change events
	''' those assignments raise.
	''' </summary>
	Private m_IgnoreClicks As Boolean
	''' <summary>
	''' Set in LoadData from the device type, version and relays; it decides whether the door-time
	''' controls are visible, whether SaveData writes DoorTime or clears the global door time, and
	''' whether door time counts in SetupDefaultButton.
	''' </summary>
	Private m_HasDoorTime As Boolean
	Private m_Scaler As GuiScaler = New GuiScaler

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            ' The scaler records the new factor so that SetupButtonImages can choose the large or
            ' small image set for the rescaled form.
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmTalkback_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Suppresses change tracking during setup; the Finally block clears the flag even if
            ' loading throws.
            m_IgnoreClicks = True
            SetChangedState(False)
            SetupControls()
            LoadData()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            m_IgnoreClicks = False
        End Try

    End Sub

	''' <summary>
	''' Must be set before the form is shown, because the Load handler calls LoadData, which reads
	''' this value.
	''' </summary>
	Public Property MacNum() As String
		Get
			MacNum = m_MacNum
		End Get
		Set(ByVal Value As String)
			m_MacNum = Value
		End Set
    End Property

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            ApplyChanges()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Cancel discards edits by reloading stored values; LoadData ends by clearing the
            ' changed state.
            LoadData()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub

    Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
        Try
            ' The copy dialog opens only after a successful save, or when nothing changed, so it
            ' copies the stored settings rather than unsaved ones.
            If ApplyChanges() Then
                Dim frmCopy As New frmCopySettings
                frmCopy.CopyType = frmCopySettings.CopyTypes.CopyTalkback
                frmCopy.MacNum = m_MacNum
                frmCopy.ShowDialog()
                frmCopy.Dispose()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub

    Private Sub cmdDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Try
            ' The flag stops each control assignment below from firing FieldChanged; a single
            ' explicit SetupDefaultButton and SetChangedState(True) follow instead.
            m_IgnoreClicks = True
            txtThreshold.Text = CStr(DEF_TB_THRESHOLD)
            ' These values (10, 10, 5 and DEF_TB_THRESHOLD) must match the comparisons in
            ' SetupDefaultButton, or the Defaults button would stay enabled after being pressed.
            SelectComboValue(cboHoldTime, 10)
            SelectComboValue(cboXmtDelay, 10)
            SelectComboValue(cboDoorTime, 5)
            SetupDefaultButton()
            SetChangedState(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            m_IgnoreClicks = False
        End Try

    End Sub

    ''' <summary>
    ''' Shared handler for all four inputs.
    ''' </summary>
    Private Sub FieldChanged(ByVal eventSender As System.Object, ByVal e As System.EventArgs) Handles txtThreshold.TextChanged, cboXmtDelay.SelectedIndexChanged, cboHoldTime.SelectedIndexChanged, cboDoorTime.SelectedIndexChanged
        Try
            If (Not m_IgnoreClicks) Then
                SetupDefaultButton()
                SetChangedState(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub

    Private Sub NumBoxKeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtThreshold.KeyPress
        Try
            Dim KeyAscii As Integer
            KeyAscii = AscW(e.KeyChar)
            ' A key that comes back from Allow_Digits_Only as 0 is swallowed; if an exception
            ' occurs, the key is rejected as well.
            Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            e.Handled = True
        End Try
    End Sub

    Private Function ApplyChanges() As Boolean
        Dim Result As Boolean
        Dim MsgShown As Boolean

        Try
            Result = SaveData(MsgShown)
            ' Shows the generic error only when SaveData failed without already showing its own
            ' message, such as VerifyData's invalid-data box, so the user never sees two dialogs.
            If (Not Result And Not MsgShown) Then
                MsgBox("Modified talkback settings could not be saved at this time.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Data Error")
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return Result
        End Try

    End Function

    ''' <summary>
    ''' Ensures the combo holds the integers MinValue to MaxValue, and rebuilds only when the count,
    ''' first item or last item differ. For example, a door-time list of 1 to 5 on a device whose
    ''' range is 99 gives NewCount 99 against 5, so it is rebuilt. A list with one extra stored
    ''' value appended (count 51 against 50) is also rebuilt, which removes that stale entry on the
    ''' next load.
    ''' </summary>
    Private Function FillComboBox(ByRef cbo As System.Windows.Forms.ComboBox, ByVal MinValue As Integer, ByVal MaxValue As Integer) As Boolean
        Dim Result As Boolean
        Dim CurrentCount As Integer
        Dim i As Integer
        Dim NewCount As Integer
        Dim IsDirty As Boolean

        Try
            Result = True
            ' Starts true so that an empty combo is always filled.
            IsDirty = True
            CurrentCount = cbo.Items.Count
            NewCount = MaxValue - MinValue + 1

            If (CurrentCount > 0) Then
                If NewCount = CurrentCount Then
                    If Val(cbo.Items(0).ToString()) = MinValue Then
                        If Val(cbo.Items(CurrentCount - 1).ToString()) = MaxValue Then
                            IsDirty = False
                        End If
                    End If
                End If
            End If

            If IsDirty Then
                cbo.BeginUpdate()
                cbo.Items.Clear()
                For i = MinValue To MaxValue
                    cbo.Items.Add(i)
                Next i
                ' A placeholder selection; LoadData immediately selects the real value.
                cbo.SelectedIndex = 0
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            ' EndUpdate is paired with the BeginUpdate, which runs only on the rebuild path.
            If IsDirty Then cbo.EndUpdate()
        End Try

    End Function

    Public Function LoadData() As Boolean
        Dim BoxInfo As dbBox = Nothing
        Dim DevProps As dbProperties = Nothing
        Dim DevType As Integer
        Dim Ver As System.Version
        Dim Result As Boolean

        Try
            Result = True
            m_IgnoreClicks = True
            m_HasDoorTime = False
            ' The default door-time range is 1 to 5 seconds, widened to 99 when the device type's
            ' DoorTimeExt feature applies to the box version.
            Dim MaxSecs As Integer = 5

            If Len(MacNum) > 0 Then
                ' A failed box lookup marks the result false but still fills the controls, leaving
                ' door time hidden and the range at 5.
                If dbAccess.Boxes_GetItem(BoxInfo, MacNum) = False Then
                    Result = False
                Else
                    DevType = BoxInfo.DevType
                    Ver = BoxInfo.GetVersion()
                    m_HasDoorTime = DEVINFO(DevType).UseGlobalDoorTime(Ver, BoxInfo.Relays)
                    If (DEVINFO(DevType).DoorTimeExt.HasFeature(Ver)) Then
                        MaxSecs = 99
                    End If
                End If
            End If

            lblDoorTime.Visible = m_HasDoorTime
            cboDoorTime.Visible = m_HasDoorTime

            If (Not FillComboBox(cboHoldTime, 1, 50)) Then Result = False
            If (Not FillComboBox(cboXmtDelay, 1, 50)) Then Result = False
            If (Not FillComboBox(cboDoorTime, 1, MaxSecs)) Then Result = False

            ' Defaults are applied first; if the stored properties cannot be read, they remain on
            ' screen and the result is false.
            txtThreshold.Text = CStr(DEF_TB_THRESHOLD)

            SelectComboValue(cboHoldTime, 10)
            SelectComboValue(cboXmtDelay, 10)
            SelectComboValue(cboDoorTime, 5)

            If (Len(m_MacNum) > 0) Then
                If dbAccess.Properties_GetItem(DevProps, m_MacNum) = False Then
                    Result = False
                Else
                    txtThreshold.Text = CStr(DevProps.Threshold)
                    ' A stored value outside the list is appended and selected, so it is shown and
                    ' saved unchanged. For example, a HoldTime of 60 becomes the 51st item.
                    If (Not SelectComboValue(cboHoldTime, DevProps.HoldTime)) Then
                        cboHoldTime.Items.Add(DevProps.HoldTime)
                        cboHoldTime.SelectedIndex = cboHoldTime.Items.Count - 1
                    End If
                    If (Not SelectComboValue(cboXmtDelay, DevProps.XmtDelay)) Then
                        cboXmtDelay.Items.Add(DevProps.XmtDelay)
                        cboXmtDelay.SelectedIndex = cboXmtDelay.Items.Count - 1
                    End If
                    If (Not SelectComboValue(cboDoorTime, DevProps.DoorTime)) Then
                        cboDoorTime.Items.Add(DevProps.DoorTime)
                        cboDoorTime.SelectedIndex = cboDoorTime.Items.Count - 1
                    End If
                End If
            End If

            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            ' Runs on every outcome, so a load never leaves the form marked dirty or the Defaults
            ' button stale.
            SetupDefaultButton()
            SetChangedState(False)
            m_IgnoreClicks = False
        End Try

    End Function

    ''' <summary>
    ''' Returns true when nothing changed. Otherwise it validates, builds a dbProperties from
    ''' InitDefaults plus the form values, updates the talkback properties and flags the box for
    ''' update in one transaction. MsgShown reports whether a message was already displayed.
    ''' </summary>
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim Result As Boolean
        Dim DevProps As dbProperties
        Dim Success As Boolean
        Dim TranID As String = ""
        Dim ClearGlobalDoorTime As Boolean

        Try
            Result = False
            MsgShown = False
            Success = True

            If (Not m_InfoChanged) Then
                Result = True
            ElseIf (VerifyData(MsgShown)) Then
                Dim Status As Boolean

                Me.Cursor = Cursors.WaitCursor

                DevProps = New dbProperties
                InitDefaults(DevProps)

                DevProps.MacNum = m_MacNum
                DevProps.Threshold = Val(txtThreshold.Text)
                DevProps.HoldTime = Val(cboHoldTime.SelectedItem)
                DevProps.XmtDelay = Val(cboXmtDelay.SelectedItem)
                ' Without door-time support, DoorTime keeps its InitDefaults value and the update
                ' is asked to clear the global door time instead.
                If (m_HasDoorTime) Then
                    DevProps.DoorTime = Val(cboDoorTime.SelectedItem)
                Else
                    ClearGlobalDoorTime = True
                End If

                If (dbAccess.Transaction_Begin(TranID) = False) Then
                    Success = False
                Else
                    ' Each step runs only if the previous one succeeded; any failure rolls back
                    ' the whole transaction.
                    If (Success) AndAlso (dbAccess.Properties_UpdateTB(DevProps, ClearGlobalDoorTime) = False) Then
                        Success = False
                    End If

                    If (Success) AndAlso (dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False) Then
                        Success = False
                    End If

                    If (Not Success) Then
                        dbAccess.Transaction_Rollback()
                    Else
                        Status = dbAccess.Transaction_Commit()

                        ' The form clears its dirty state and tells the main form that the device
                        ' needs an update only after the commit succeeds; a failed commit leaves
                        ' the edits pending for a retry.
                        If (Status) Then
                            SetChangedState(False)

                            frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                        End If

                        Result = Status
                    End If
                End If
            End If

            Return Result
        Catch ex As Exception
            ' Rolls back the transaction begun above when any step throws.
            dbAccess.Transaction_Rollback(TranID)
            Trace.WriteLine(ex.ToString())
            Return Result
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' The single place that keeps the main form's pending flag, Apply, Cancel and m_InfoChanged in
    ''' step; every caller relies on this.
    ''' </summary>
    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
        Try
            frmMaine.DefInstance.SetChangesPending(ChangedState)

            cmdApply.Enabled = ChangedState
            cmdCancel.Enabled = ChangedState
            m_InfoChanged = ChangedState
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

    Private Sub SetupButtonImages()
        Try
            ' The image set follows the scaler, so it is re-chosen on each rescale.
            If (m_Scaler.UseLargeImages) Then
                cmdApply.Image = My.Resources.ApplyLarge
                cmdCancel.Image = My.Resources.CancelLarge
            Else
                cmdApply.Image = My.Resources.ApplySmall
                cmdCancel.Image = My.Resources.CancelSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Function SetupControls() As Boolean
        Try
            lblThreshold.Text = "Threshold : (" & CStr(TB_THRESHOLD_MIN) & " - " & CStr(TB_THRESHOLD_MAX) & ")"
            ' Limits typing to as many characters as TB_THRESHOLD_MAX has digits.
            txtThreshold.MaxLength = Len(CStr(TB_THRESHOLD_MAX))
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Enables Defaults only when a value differs from the set restored by cmdDefaults_Click. A
    ''' combo with no selection counts as matching, and door time is ignored while hidden.
    ''' </summary>
    Private Sub SetupDefaultButton()
        Try
            Dim EnableDefaultButton As Boolean

            EnableDefaultButton = False

            If (Not EnableDefaultButton) Then
                If (Val(txtThreshold.Text) <> DEF_TB_THRESHOLD) Then
                    EnableDefaultButton = True
                End If
            End If
            If (Not EnableDefaultButton) Then
                If (cboHoldTime.SelectedIndex >= 0) Then
                    If (Val(cboHoldTime.SelectedItem) <> 10) Then
                        EnableDefaultButton = True
                    End If
                End If
            End If
            If (Not EnableDefaultButton) Then
                If (cboXmtDelay.SelectedIndex >= 0) Then
                    If (Val(cboXmtDelay.SelectedItem) <> 10) Then
                        EnableDefaultButton = True
                    End If
                End If
            End If
            If (Not EnableDefaultButton And m_HasDoorTime) Then
                If (cboDoorTime.SelectedIndex >= 0) Then
                    If (Val(cboDoorTime.SelectedItem) <> 5) Then
                        EnableDefaultButton = True
                    End If
                End If
            End If

            cmdDefaults.Enabled = EnableDefaultButton
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Checks only the threshold, which must be non-empty, all digits after trimming, and within
    ''' TB_THRESHOLD_MIN to TB_THRESHOLD_MAX. On failure it shows one message and focuses the
    ''' offending control.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        Dim ErrMsg As String
        Dim Result As Boolean
        Dim ThresholdOK As Boolean
        Dim Threshold As Integer
        Dim ErrBox As System.Windows.Forms.Control = Nothing
        Dim DataStr As String

        Try
            Me.Cursor = Cursors.WaitCursor
            Result = False
            MsgShown = False
            ErrMsg = ""

            'Verifies require data was entered.

            If (ErrMsg = "" And Not MsgShown) Then
                ThresholdOK = False

                DataStr = Trim(txtThreshold.Text)

                If Len(DataStr) > 0 AndAlso AllDigits(DataStr) Then
                    Threshold = CInt(Val(DataStr))

                    If Threshold >= TB_THRESHOLD_MIN And Threshold <= TB_THRESHOLD_MAX Then
                        ThresholdOK = True
                    End If
                End If

                If (ThresholdOK) Then
                    ' Writes back the normalized number, so "007" becomes "7". This raises
                    ' TextChanged, which simply re-marks the already dirty form.
                    txtThreshold.Text = CStr(Threshold)
                Else
                    ErrMsg = "The Threshold must be a number between " & CStr(TB_THRESHOLD_MIN) & " and " & CStr(TB_THRESHOLD_MAX) & "."
                    ErrBox = txtThreshold
                End If
            End If

            If (ErrMsg = "" And Not MsgShown) Then
                Result = True
            Else
                If Not MsgShown Then
                    MsgShown = True
                    ' The wait cursor is reset before the modal message box so that it does not
                    ' stay visible over the dialog.
                    Me.Cursor = Cursors.Default
                    MsgBox(ErrMsg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Data")
                End If

                If ErrBox IsNot Nothing Then
                    If (ErrBox.Enabled) Then ErrBox.Focus()
                End If
            End If

            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return Result
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Function

End Class
