' Edits the Cistera server address and volume stored for one device, keyed by MacNum, and saves
' them through dbAccess. Load sets up the control ranges, then LoadData fills the controls from
' the stored record or from defaults. User edits go through SetChangedState, which marks the form
' dirty, enables Apply and Cancel, and tells frmMaine that changes are pending. Apply (and Copy)
' validate with VerifyData and write both values in one transaction in SaveData. m_IgnoreClicks
' keeps the code's own filling of controls from counting as an edit.
Option Explicit On
Option Strict On

Friend Class frmCistera
    Inherits System.Windows.Forms.Form
#Region "Data Members"
    ''' <summary>
    ''' Device key passed to every dbAccess call and to the copy dialog. It must be set through
    ''' MacNum before the form loads, because Load reads it.
    ''' </summary>
    Private m_MacNum As String

    ''' <summary>
    ''' True while the code itself fills controls, so the TextChanged and ValueChanged handlers do
    ''' not mark the form dirty.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    ''' <summary>
    ''' Changed only through SetChangedState. While it is False, SaveData does nothing and reports
    ''' success.
    ''' </summary>
    Private m_InfoChanged As Boolean
    Private m_Scaler As GuiScaler = New GuiScaler
#End Region

#Region "Form Events"
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        Call InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs when Windows Forms rescales the form. The factor goes to the scaler before
    ''' SetupButtonImages runs, so the large or small icon choice follows the new scale.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            Call m_Scaler.AdjustCurrentFactor(factor)

            Call SetupButtonImages()
        Catch ex As Exception
            Call Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' SetupControls must run before LoadData, because LoadMainSettings clamps the stored volume to
    ''' the track bar range set there. The Finally block re-enables change tracking even when
    ''' loading fails.
    ''' </summary>
    Private Sub frmCistera_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_IgnoreClicks = True

            Call SetChangedState(False)
            Call SetupControls()
            Call LoadData()
        Catch ex As Exception
            Call Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    Public Property MacNum() As String
        Get
            MacNum = Me.m_MacNum
        End Get
        Set(ByVal Value As String)
            Me.m_MacNum = Value
        End Set
    End Property
#End Region

#Region "Event Handlers"
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            Call ApplyChanges()
        Catch ex As Exception
            Call Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Discards edits by reloading the stored values. LoadData also clears the dirty state.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Call LoadData()
        Catch ex As Exception
            Call Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Pending edits are saved first, so the copy dialog works from stored settings. ApplyChanges
    ''' also returns True when nothing was changed, so the dialog still opens then.
    ''' </summary>
    Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
        Dim frmCopy As frmCopySettings

        Try
            If ApplyChanges() Then
                Me.Cursor = Cursors.WaitCursor
                frmCopy = New frmCopySettings
                frmCopy.CopyType = frmCopySettings.CopyTypes.CopyCistera
                frmCopy.MacNum = Me.m_MacNum
                Call frmCopy.ShowDialog()
                Call frmCopy.Dispose()
            End If
        Catch ex As Exception
            Call Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Only controls whose value actually changes raise their change events. That marks the form
    ''' dirty, so the defaults still need Apply to be stored.
    ''' </summary>
    Private Sub cmdDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Try
            Me.txtAddr.Text = ""
            Me.tbVolume.Value = 50
        Catch ex As Exception
            Call Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shared dirty-marking handler for both text boxes. txtPort is hidden by SetupControls, so in
    ''' practice only the address box triggers it.
    ''' </summary>
    Private Sub FieldChanged(ByVal eventSender As System.Object, ByVal e As System.EventArgs) Handles txtPort.TextChanged, txtAddr.TextChanged
        Try
            If Not Me.m_IgnoreClicks Then Call SetChangedState(True)
        Catch ex As Exception
            Call Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' A KeyAscii of 0 after the check means the key is rejected, and Handled stops it from
    ''' reaching the box. An exception also blocks the key.
    ''' </summary>
    Private Sub txtAddr_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAddr.KeyPress
        Try
            Dim KeyAscii As Integer

            KeyAscii = AscW(e.KeyChar)
            Call Allow_IPDigits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Call Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    Private Sub txtPort_KeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPort.KeyPress
        Try
            Dim KeyAscii As Integer

            KeyAscii = AscW(e.KeyChar)
            Call Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Call Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' The label is refreshed on every value change, including the code's own changes made while
    ''' m_IgnoreClicks is set.
    ''' </summary>
    Private Sub tbVolume_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbVolume.ValueChanged
        Try
            If Not Me.m_IgnoreClicks Then Call SetChangedState(True)
            Call SetVolumeLabel()
        Catch ex As Exception
            Call Trace.WriteLine(ex.ToString)
        End Try
    End Sub
#End Region

#Region "Private Implementation"
    ''' <summary>
    ''' The generic message appears only when SaveData failed without showing its own dialog, so the
    ''' user sees at most one message per attempt.
    ''' </summary>
    Private Function ApplyChanges() As Boolean
        Dim Success, MsgShown As Boolean

        Try
            Success = SaveData(MsgShown)
            If Not Success And Not MsgShown Then
                MsgBox("Modified Cistera settings could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If
            ApplyChanges = Success
        Catch ex As Exception
            Call Trace.WriteLine(ex.ToString)
            ApplyChanges = Success
        End Try
    End Function

	''' <summary>
	''' The caller's m_IgnoreClicks value is saved and restored, so a call from Load leaves it True.
	''' The Finally block clears the dirty state even on failure, which disables Apply and Cancel
	''' after any reload.
	''' </summary>
	Public Function LoadData() As Boolean
		Dim Success, IgnoreFlag As Boolean

		Try
			Success = True
			IgnoreFlag = Me.m_IgnoreClicks
			Me.m_IgnoreClicks = True

			If Not LoadMainSettings() Then Success = False

			LoadData = Success
		Catch ex As Exception
			Call Trace.WriteLine(ex.ToString)
			LoadData = False
		Finally
			Call SetChangedState(False)
			Me.m_IgnoreClicks = IgnoreFlag
		End Try
	End Function

	''' <summary>
	''' When no record is found, defaults tagged with this MacNum are shown but False is returned. A
	''' port of 0 or less shows as blank. Volume is clamped to the bar, so a stored 150 shows as
	''' 100.
	''' </summary>
	Private Function LoadMainSettings() As Boolean
		Dim CisteraInfo As VoipDataAccess.DataItems.dbCistera = Nothing
		Dim Success As Boolean

		Dim Volume As Integer

		Try
			Success = True

			If Not dbAccess.Cistera_GetItem(Me.m_MacNum, CisteraInfo) Then
				Success = False
				CisteraInfo = New VoipDataAccess.DataItems.dbCistera
				Call InitDefaults(CisteraInfo)
				CisteraInfo.MacNum = Me.m_MacNum
			End If

			Me.txtAddr.Text = CisteraInfo.CistServer
			Me.txtPort.Text = CStr(If(CisteraInfo.CistPort > 0, CObj(CisteraInfo.CistPort), ""))

			Volume = CisteraInfo.CistVolume
			If Volume < Me.tbVolume.Minimum Then
				Me.tbVolume.Value = Me.tbVolume.Minimum
			ElseIf Volume > Me.tbVolume.Maximum Then
				Me.tbVolume.Value = Me.tbVolume.Maximum
			Else
				Me.tbVolume.Value = Volume
			End If

			LoadMainSettings = Success
		Catch ex As Exception
			Call Trace.WriteLine(ex.ToString)
			LoadMainSettings = False
		Finally
			' Runs in Finally because assigning a Value equal to the current one raises no
			' ValueChanged event, so the label would otherwise stay stale.
			Call SetVolumeLabel()
		End Try
	End Function

	''' <summary>
	''' Returns True without writing when nothing is dirty. If validation fails it returns False,
	''' and VerifyData has already set MsgShown. Otherwise the address and then the volume are
	''' written in one transaction, each step only if the one before it succeeded.
	''' </summary>
	Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
		Dim Success, OkSoFar, UpdateReq, RebootRequired As Boolean
		Dim TransId As String = ""

		Dim Addr As String

		Dim Volume, Port As Integer

		Try
			Success = False
			MsgShown = False
			OkSoFar = True

			If Not m_InfoChanged Then
				' No Changes to commit
				Success = True
			ElseIf Not VerifyData(MsgShown) Then
				OkSoFar = False
			Else
				Me.Cursor = Cursors.WaitCursor

				Addr = Trim(Me.txtAddr.Text)
				Volume = Me.tbVolume.Value

				Port = DEF_CISTERA_PORT

				' Transaction_Begin fills TransId. The exception handler passes that id to the
				' rollback.
				If Not CType(dbAccess, VoipDataAccess.AccessHost).Transaction_Begin(TransId) Then
					OkSoFar = False
				Else
					If OkSoFar Then
						UpdateReq = False
						' The setter reports through UpdateReq whether the stored change needs the
						' device to be updated. Any such report sets RebootRequired.
						If Not dbAccess.Cistera_SetAddress(Me.m_MacNum, Addr, UpdateReq) Then OkSoFar = False
						If OkSoFar And UpdateReq Then RebootRequired = True
					End If

					If OkSoFar Then
						UpdateReq = False
						If Not dbAccess.Cistera_SetVolume(Me.m_MacNum, Volume, UpdateReq) Then
							OkSoFar = False
						ElseIf UpdateReq Then
							RebootRequired = True
						End If
					End If

					' The box's update flag is written inside the same transaction, so a rollback
					' also undoes it.
					If OkSoFar And RebootRequired Then
						If Not dbAccess.Boxes_SetUpdateRequired(True, Me.m_MacNum) Then OkSoFar = False
					End If

					' Any failed step rolls back everything. Only a successful commit clears the
					' dirty state and tells frmMaine that this box needs an update.
					If Not OkSoFar Then
						' Error setting data - Abort all changes
						CType(dbAccess, VoipDataAccess.AccessHost).Transaction_Rollback()
					Else
						' Changes successful - Commit changes
						Success = CType(dbAccess, VoipDataAccess.AccessHost).Transaction_Commit()

						If Success Then
							Call SetChangedState(False)

							If RebootRequired Then frmMaine.DefInstance.SetUpdateRequired(True, Me.m_MacNum)

						End If
					End If
				End If
			End If
			SaveData = Success
		Catch ex As Exception
			CType(dbAccess, VoipDataAccess.AccessHost).Transaction_Rollback(TransId)
			Call Trace.WriteLine(ex.ToString)
			SaveData = Success
		Finally
			Me.Cursor = Cursors.Default
		End Try
	End Function

	''' <summary>
	''' Keeps frmMaine's pending flag, the Apply and Cancel buttons, and m_InfoChanged in step.
	''' Every change to the dirty state goes through here.
	''' </summary>
	Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
		Try
			Call frmMaine.DefInstance.SetChangesPending(ChangedState)
			Me.cmdApply.Enabled = ChangedState
			Me.cmdCancel.Enabled = ChangedState

			Me.m_InfoChanged = ChangedState

			SetChangedState = True
		Catch ex As Exception
			Call Trace.WriteLine(ex.ToString)
			SetChangedState = False
		End Try
    End Function

    ''' <summary>
    ''' Called from ScaleControl after the scaler has the current factor, so the image size matches
    ''' the form's scale.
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
            Call Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Fifteen characters fits a dotted IPv4 address such as 255.255.255.255. The port box allows
    ''' as many characters as PORT_MAX has digits. The port controls are hidden.
    ''' </summary>
    Private Function SetupControls() As Boolean
        Try
            Me.txtAddr.MaxLength = 15
            Me.txtPort.MaxLength = CStr(PORT_MAX).Length

            Me.lblPort.Visible = False
            Me.txtPort.Visible = False

            Me.tbVolume.Minimum = 0
            Me.tbVolume.Maximum = 100
            Me.tbVolume.Value = 50

            SetupControls = True
        Catch ex As Exception
            Call Trace.WriteLine(ex.ToString)
            SetupControls = False
        End Try
    End Function

    ''' <summary>
    ''' Positive values get a leading plus: 0 shows as "0" and 30 as "+30".
    ''' </summary>
    Private Sub SetVolumeLabel()
        Dim Value As Integer

        Try
            Value = Me.tbVolume.Value
            If Value <= 0 Then
                Me.lblVolumeVal.Text = CStr(Value)
            Else
                Me.lblVolumeVal.Text = "+" & CStr(Value)
            End If
        Catch ex As Exception
            Call Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' A blank or whitespace-only address is accepted and normalized to "". Any other address must
    ''' pass ValidIPString and is rewritten in FixIP's form before saving.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        Dim Success As Boolean
        Dim ErrorMsg, TempString As String
        Dim Ctrl As System.Windows.Forms.Control = Nothing

        Try
            Me.Cursor = Cursors.WaitCursor

            Success = False
            MsgShown = False
            ErrorMsg = ""
            If (ErrorMsg = "") And Not MsgShown Then
                If String.IsNullOrWhiteSpace(Me.txtAddr.Text) Then
                    Me.txtAddr.Text = ""
                Else
                    ' Check for valid server ip address
                    TempString = Trim(Me.txtAddr.Text)
                    If Not ValidIPString(TempString) Then
                        ErrorMsg = "A valid Server Address is required."
                        Ctrl = Me.txtAddr
                    Else
                        TempString = FixIP(TempString)
                        Me.txtAddr.Text = TempString
                    End If
                End If
            End If

            ' On failure one message box is shown, MsgShown tells the callers not to show another,
            ' and focus moves to the offending control if it is enabled.
            If (ErrorMsg = "") And Not MsgShown Then
                Success = True
            ElseIf Not MsgShown Then
                MsgShown = True
                Me.Cursor = Cursors.Default
                MsgBox(ErrorMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                If Not Ctrl Is Nothing Then
                    If Ctrl.Enabled Then Ctrl.Focus()
                End If
            End If
            VerifyData = Success
        Catch ex As Exception
            Call Trace.WriteLine(ex.ToString)
            VerifyData = Success
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function
#End Region

End Class
