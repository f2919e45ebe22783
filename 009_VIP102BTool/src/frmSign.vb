' Edits one sign device's display settings, identified by MacNum, and stores them in the database.
' On load the form reads the device's type, version and feature set to decide which controls
' appear: light sensor, fixed or timed brightness, eco mode, text color, language, and the
' countdown and IC buttons. It then fills those controls from the stored sign record, or from
' defaults when there is none. Any edit raises a pending-changes flag that is shared with the main
' form; Apply saves through VerifyData and a database transaction, and Cancel reloads.
' m_IgnoreClicks must stay set while code fills controls so that change events don't mark the form
' dirty, and each button that opens a sub-dialog saves first.
Option Strict On
Option Explicit On

Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Friend Class frmSign
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' MAC number of the sign being edited. The caller sets it through MacNum before the form
    ''' loads, because Load uses it for every database lookup.
    ''' </summary>
    Private m_MacNum As String
    ''' <summary>
    ''' True while code is filling controls. The change handlers check it so that programmatic
    ''' updates neither mark the form dirty nor re-run the layout logic.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    ''' <summary>
    ''' Pending-edits flag, changed only through SetChangedState. SaveData skips all work while it
    ''' is False.
    ''' </summary>
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' Designer positions of the Timed radio and button, captured at load. SetupForDeviceFeatures
    ''' moves them up into the sensor row when there is no sensor and uses these values to put them
    ''' back.
    ''' </summary>
    Private m_TimedRadioTop As Integer
    Private m_TimedButtonTop As Integer

    ''' <summary>
    ''' Feature flags filled by LoadMainDevice from the device's feature set and version. They drive
    ''' which controls are visible, which mode SaveData writes and which fields VerifyData checks.
    ''' </summary>
    Private m_HasSensor As Boolean
    Private m_HasEcoMode As Boolean
    Private m_HasTextColor As Boolean
    Private m_HasLanguage As Boolean
    Private m_HasFixedBright As Boolean
    Private m_HasTimedBright As Boolean
    Private m_HasCountdown As Boolean
    Private m_HasInformaCast As Boolean

    ''' <summary>
    ''' Upper bound for every brightness field. It starts at 12 and is replaced by the device's own
    ''' limit in LoadMainDevice.
    ''' </summary>
    Private m_MaxBrightAllowed As Integer
    Private m_Scaler As New GuiScaler()


    ''' <summary>
    ''' WinForms calls this during DPI autoscaling. The scaler records the factor so that
    ''' SetupButtonImages can pick large or small Apply/Cancel images to suit it.
    ''' </summary>
    Protected Overloads Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            Me.m_Scaler.AdjustCurrentFactor(factor)

            Call SetupButtonImages()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub frmSign_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' m_IgnoreClicks stays True through every loading step and is released in Finally,
            ' even if loading throws.
            m_IgnoreClicks = True

            m_MaxBrightAllowed = 12 'this is different for different signs

            'Remember radio button and timed button positions to restore them later
            m_TimedRadioTop = rbTimed.Top
            ' The positions are captured before LoadData, because loading can move the timed
            ' controls into the sensor row.
            m_TimedButtonTop = cmdTimed.Top

            ' The form starts clean, so Apply and Cancel stay disabled until the user edits
            ' something.
            Call SetChangedState(False)
            Call InitializeControls()
            Call LoadData(True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    Public Property MacNum As String
        Get
            Return m_MacNum
        End Get
        Set(Value As String)
            m_MacNum = Value
        End Set
    End Property

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            'save info
            Call ApplyChanges()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' False skips the device feature lookup, so only the stored settings are reloaded over
            ' the user's edits.
            Call LoadData(False)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
        Dim frmCopy As frmCopySettings

        Try

            ' Pending edits are saved before the copy dialog opens, so the settings copied are the
            ' ones on screen. Invalid data or a failed save stops here.
            If Me.ApplyChanges() = False Then Exit Sub

            Me.Cursor = Cursors.WaitCursor

            frmCopy = New frmCopySettings
            frmCopy.CopyType = frmCopySettings.CopyTypes.CopySign
            frmCopy.MacNum = m_MacNum
            frmCopy.ShowDialog()
            Call frmCopy.Dispose()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdCountdown_Click(sender As Object, e As EventArgs) Handles cmdCountdown.Click
        Try

            ' Same save-first rule as the other sub-dialog buttons: frmCountdown works from the
            ' stored record.
            If Not ApplyChanges() Then Exit Sub

            Me.Cursor = Cursors.WaitCursor

            Dim frmCountdown As New frmCountdown
            frmCountdown.MacNum = m_MacNum
            frmCountdown.ShowDialog()
            frmCountdown.Dispose()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Try
            ' Each brightness default is capped by the device limit. For example, with
            ' m_MaxBrightAllowed = 8 the fixed brightness becomes Min(12, 8) = 8. These
            ' assignments fire FieldChanged, so the form becomes dirty, but nothing is stored
            ' until Apply.
            txtFixedBright.Text = CStr(Math.Min(12, m_MaxBrightAllowed))
            txtMaxBright.Text = CStr(Math.Min(DEF_SIGN_MAX_BRIGHTNESS, m_MaxBrightAllowed))
            txtMinBright.Text = CStr(Math.Min(DEF_SIGN_MIN_BRIGHTNESS, m_MaxBrightAllowed))
            txtHighRaw.Text = CStr(DEF_SIGN_HIGH_RAW)
            txtLowRaw.Text = CStr(DEF_SIGN_LOW_RAW)
            txtEcoMinutes.Text = CStr(DEF_SIGN_ECO_MINUTES)
            chkEcoMode.Checked = False
            rbTimed.Checked = False 'Added 12/4/2017
            ' Sensor mode is the default when the device has a light sensor; otherwise fixed mode
            ' is.
            If m_HasSensor Then
                rbFixed.Checked = False
                rbSensor.Checked = True
            Else
                rbSensor.Checked = False
                rbFixed.Checked = True
            End If

            ' The combos are only touched when the device supports them, since their item lists
            ' are empty otherwise.
            If m_HasTextColor Then
                Call SelectComboByValue(cboTextColor, CInt(DeviceEnums.SignColors.Red))
            End If

            If m_HasLanguage Then
                Call SelectComboByValue(cboLanguage, CInt(DeviceEnums.SignLanguages.English))
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdInformaCast_Click(sender As Object, e As EventArgs) Handles cmdInformaCast.Click
        Try


            ' Edits are saved before the IC dialog opens; if the save fails the dialog is not
            ' shown.
            If Not ApplyChanges() Then Exit Sub


            Me.Cursor = Cursors.WaitCursor

            Dim FrmIC As New frmICSigns
            FrmIC.MacNum = m_MacNum
            FrmIC.ShowDialog()
            FrmIC.Dispose()


        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdTimed_Click(sender As Object, e As EventArgs) Handles cmdTimed.Click
        Dim frmTimed As frmTimedBrightness

        Try
            ' Timed schedules are edited in frmTimedBrightness. Saving first stores the Timed mode
            ' choice before that dialog reads the record.
            If Not ApplyChanges() Then Exit Sub

            Me.Cursor = Cursors.WaitCursor

            frmTimed = New frmTimedBrightness()
            frmTimed.MacNum = m_MacNum
            frmTimed.ShowDialog()
            Call frmTimed.Dispose()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Toggling eco mode enables or disables the minutes field as well as marking the form dirty.
    ''' </summary>
    Private Sub chkEcoMode_CheckedChanged(sender As Object, e As EventArgs) Handles chkEcoMode.CheckedChanged
        Try
            If m_IgnoreClicks = False Then
                Call SetupForEcoMode()
                Call SetChangedState(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves every text and combo edit. Any change, even one that is typed and then
    ''' reverted, enables Apply and Cancel.
    ''' </summary>
    Private Sub FieldChanged(eventSender As Object, e As EventArgs) Handles txtEcoMinutes.TextChanged, txtFixedBright.TextChanged, txtHighRaw.TextChanged, txtLowRaw.TextChanged, txtMaxBright.TextChanged, txtMinBright.TextChanged, cboTextColor.SelectedIndexChanged, cboLanguage.SelectedIndexChanged
        Try
            If m_IgnoreClicks = False Then
                Call SetChangedState(True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub NumBox_KeyPress(ByVal eventSender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtEcoMinutes.KeyPress, txtFixedBright.KeyPress, txtHighRaw.KeyPress, txtLowRaw.KeyPress, txtMaxBright.KeyPress, txtMinBright.KeyPress
        Try
            ' The helper works on the character code. A code of zero afterwards marks the key as
            ' rejected, and setting Handled keeps it out of the box. VerifyData still rechecks the
            ' text with IsDigitString before saving.
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Call Allow_Digits_Only(KeyAscii)
            If (KeyAscii = 0) Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ' On an error the key is dropped rather than let through.
            e.Handled = True
        End Try
    End Sub

    Private Sub Radio_CheckedChanged(sender As Object, e As EventArgs) Handles rbFixed.CheckedChanged, rbSensor.CheckedChanged, rbTimed.CheckedChanged
        Dim TmpRadio As RadioButton

        Try
            If Not m_IgnoreClicks Then

                TmpRadio = DirectCast(sender, RadioButton)
                ' CheckedChanged fires both for the radio being cleared and for the one being set.
                ' Acting only on the checked one runs the layout update once per switch.
                If TmpRadio.Checked Then

                    Call SetupForBrightMode()

                    Call SetChangedState(True)

                End If

            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Wraps SaveData for the buttons. It returns True when the save worked or nothing was pending.
    ''' The generic message appears only when SaveData failed without VerifyData already showing its
    ''' own, so the user never gets two dialogs.
    ''' </summary>
    Private Function ApplyChanges() As Boolean
        Dim Success As Boolean
        Dim MsgShown As Boolean
        Try
            Success = SaveData(MsgShown)

            If Success = False And MsgShown = False Then
                MsgBox("Modified Sign settings could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return Success
        End Try
    End Function

    ''' <summary>
    ''' Each box's length limit is the digit count of the brightness limit; a limit of 12 allows two
    ''' characters. Range checks happen later in VerifyData. SetupForDeviceFeatures calls this again
    ''' because the limit can change once the device features are read.
    ''' </summary>
    Private Function InitializeBrightness() As Boolean
        Try

            Dim StrMaxBright As String = CStr(m_MaxBrightAllowed)
            txtMaxBright.MaxLength = StrMaxBright.Length
            txtMinBright.MaxLength = StrMaxBright.Length
            txtFixedBright.MaxLength = StrMaxBright.Length

            lblMaxBright.Text = String.Format("Max Brightness: ({0} - {1})", 1, m_MaxBrightAllowed)
            lblMinBright.Text = String.Format("Min Brightness: ({0} - {1})", 1, m_MaxBrightAllowed)
            lblFixedBright.Text = String.Format("Sign Brightness: ({0} - {1})", 1, m_MaxBrightAllowed)

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    Private Function InitializeControls() As Boolean
        Try

            ' Each MaxLength is the digit count of that field's upper bound. Values that fit can
            ' still be out of range, so VerifyData checks the numbers.
            Dim StrMaxEcoMinutes = CStr(SIGN_ECO_MINUTES_MAX)
            txtEcoMinutes.MaxLength = StrMaxEcoMinutes.Length
            Dim StrHighRaw = CStr(SIGN_RAW_MAX)
            txtHighRaw.MaxLength = StrHighRaw.Length
            Dim StrLowRaw = CStr(SIGN_RAW_MAX)
            txtLowRaw.MaxLength = StrLowRaw.Length

            ' The 0 to 30 range shown here is the same range VerifyData enforces for eco minutes.
            lblEcoMinutes.Text = String.Format("Minutes: ({0} - {1})", 0, 30)
            lblHighRaw.Text = String.Format("Sensor High: ({0} - {1})", SIGN_RAW_MIN, SIGN_RAW_MAX)
            lblLowRaw.Text = String.Format("Sensor Low: ({0} - {1})", SIGN_RAW_MIN, SIGN_RAW_MAX)

            ' The brightness boxes are set up here with the starting limit; the device limit
            ' replaces it later during LoadMainDevice.
            If Not InitializeBrightness() Then
                Return False
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Public entry point that refills the form. InitDevice = True also re-reads the device
    ''' features and rebuilds the layout; False only reloads the stored settings. The previous
    ''' m_IgnoreClicks value is saved and restored, so a call from Load leaves it True until Load's
    ''' own Finally. The form always ends clean, even on failure.
    ''' </summary>
    Public Function LoadData(ByVal InitDevice As Boolean) As Boolean
        Dim Success As Boolean
        Dim SavedClicks As Boolean

        Try
            Success = True
            SavedClicks = m_IgnoreClicks
            m_IgnoreClicks = True

            If InitDevice Then
                ' A device lookup failure still lets the settings load; the False result is only
                ' reported.
                If Not LoadMainDevice() Then Success = False
            End If

            If Not LoadMainSettings() Then Success = False

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            Call SetChangedState(False)
            m_IgnoreClicks = SavedClicks
        End Try
    End Function

    ''' <summary>
    ''' Reads the box record and its sign feature set and turns them into feature flags. The flags
    ''' are cleared first, so any lookup failure leaves every optional control hidden. The Finally
    ''' block always applies the flags to the UI, so the layout matches whatever was learned.
    ''' </summary>
    Private Function LoadMainDevice() As Boolean
        Dim DevType As Integer
        Dim DevVersion As Version
        Dim TmpDbBox As dbBox = Nothing
        Dim DevFeatures As FeatureSet = Nothing
        Dim FeatureTypes As List(Of DeviceEnums.FeatureTypes)
        Dim Success As Boolean
        Dim HasControls As Boolean
        Dim AvailColors As HashSet(Of Integer) = Nothing
        Dim AvailLanguages As HashSet(Of Integer) = Nothing

        Try
            Success = True
            HasControls = False

            m_HasSensor = False
            m_HasEcoMode = False
            m_HasTextColor = False
            m_HasLanguage = False
            m_HasFixedBright = False
            m_HasTimedBright = False
            m_HasCountdown = False
            m_HasInformaCast = False
            m_MaxBrightAllowed = 12

            If Not dbAccess.Boxes_GetItem(TmpDbBox, m_MacNum) Then
                Success = False
            Else

                DevType = TmpDbBox.DevType
                DevVersion = TmpDbBox.GetVersion()

                ' Only the sign display and sign countdown feature groups are requested for this
                ' device.
                FeatureTypes = DeviceInfo.GetFeatureTypesForGroups(New List(Of DeviceEnums.FeatureGroups) From {DeviceEnums.FeatureGroups.SignDisplay,
                                                                                                                 DeviceEnums.FeatureGroups.SignCountdown})

                If Not dbAccess.Features_GetDeviceSet(DevFeatures, m_MacNum, FeatureTypes, False) Then
                    Success = False
                Else
                    With DEVINFO(DevType)

                        ' Every optional feature depends on the main sign feature. Without it all
                        ' flags stay False and the settings group and buttons are hidden.
                        If .Sign_Main.HasFeature(DevFeatures, DevVersion) Then
                            m_HasSensor = .Sign_LightSensor.HasFeature(DevFeatures, DevVersion)
                            m_HasFixedBright = .Sign_FixedBrightness.HasFeature(DevFeatures, DevVersion)
                            m_HasTimedBright = .Sign_TimedBrightness.HasFeature(DevFeatures, DevVersion)
                            ' Eco mode is only checked when a light sensor exists, because it is
                            ' saved and validated as part of the sensor settings.
                            If m_HasSensor Then
                                m_HasEcoMode = .Sign_EcoMode.HasFeature(DevFeatures, DevVersion)
                            End If

                            ' The device's own brightness limit replaces the starting value of 12
                            ' and later bounds the defaults, the labels and validation.
                            m_MaxBrightAllowed = .GetSignMaxBrightness(DevFeatures)
                            m_HasTextColor = .HasSignTextColor(DevFeatures, DevVersion)
                            If m_HasTextColor Then
                                ' The allowed colors come from the values of the clock color
                                ' feature and later filter the combo list.
                                AvailColors = DevFeatures.GetFeatStringValues(DeviceEnums.FeatureTypes.Sign_ClockColor)
                            End If

                            m_HasLanguage = .Sign_Language.HasFeature(DevFeatures, DevVersion)
                            If m_HasLanguage Then
                                AvailLanguages = DevFeatures.GetFeatStringValues(DeviceEnums.FeatureTypes.Sign_Language)
                            End If

                            m_HasCountdown = .SignCD_Main.HasFeature(DevFeatures, DevVersion)
                            ' The IC button needs two things: the device must allow either IC font
                            ' color or IC color priority, and IC must be enabled for this MAC in
                            ' the database.
                            If .Allow_IC_SignFontColor(DevFeatures, DevVersion) Then
                                m_HasInformaCast = dbAccess.ICMain_GetICEnabled(m_MacNum)
                            ElseIf .Allow_IC_ColorPriority(DevFeatures, DevVersion) Then
                                m_HasInformaCast = dbAccess.ICMain_GetICEnabled(m_MacNum)
                            End If
                        End If

                        ' The settings group and button panel show when at least one of these
                        ' features exists. Eco mode and IC can't enable them on their own.
                        HasControls = m_HasSensor Or m_HasFixedBright Or m_HasTimedBright Or m_HasTextColor Or m_HasLanguage Or m_HasCountdown

                    End With
                End If
            End If

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString())
        Finally

            ' This runs even after an exception. Null color or language sets give empty, hidden
            ' combos.
            If Not SetupForDeviceFeatures() Then
                Success = False
            End If
            If Not SetupTextColor(AvailColors) Then
                Success = False
            End If

            If Not SetupLanguage(AvailLanguages) Then
                Success = False
            End If

            If Not SetMainControlStates(HasControls) Then
                Success = False
            End If
        End Try

        Return Success
    End Function

    ''' <summary>
    ''' Fills the mode radios and value boxes from the stored sign record. The boxes are first
    ''' filled with defaults, so fields of an unselected mode still show sensible values. The mode
    ''' is chosen in priority order: timed, then sensor unless the record says to ignore the light,
    ''' otherwise fixed.
    ''' </summary>
    Private Function LoadMainSettings() As Boolean
        Dim DefaultSettings As dbSign
        Dim Success As Boolean
        Dim SignFound As Boolean
        Dim TmpSign As dbSign = Nothing

        Try
            Success = True

            'Add entry to signs table if needed
            DefaultSettings = New dbSign
            ' The defaults are built against m_MaxBrightAllowed, so LoadMainDevice has to run
            ' first for the limit to be the device's own.
            Call InitDefaults(DefaultSettings, m_MaxBrightAllowed)
            DefaultSettings.MacNum = m_MacNum

            rbFixed.Checked = False
            rbSensor.Checked = False
            rbTimed.Checked = False

            txtFixedBright.Text = CStr(DefaultSettings.MaxBrightness)
            txtMaxBright.Text = CStr(DefaultSettings.MaxBrightness)
            txtMinBright.Text = CStr(DefaultSettings.MinBrightness)
            txtHighRaw.Text = CStr(DefaultSettings.HighRaw)
            txtLowRaw.Text = CStr(DefaultSettings.LowRaw)
            txtEcoMinutes.Text = CStr(DefaultSettings.EcoMinutes)
            chkEcoMode.Checked = DefaultSettings.EcoMode

            ' When no sign record exists, the defaults object drives the choices below and the
            ' method reports False.
            If dbAccess.Signs_GetItem(m_MacNum, TmpSign) Then
                DefaultSettings = TmpSign
            Else
                Success = False
            End If

            ' SignFound starts False, so these three blocks act as an if/else chain and exactly
            ' one mode radio ends up checked.
            If Not SignFound And m_HasTimedBright And CBool(DefaultSettings.TimedBrightness) Then
                SignFound = True
                rbTimed.Checked = True
            End If

            ' Sensor mode is restored only when the device has a sensor. The sensor and eco boxes
            ' then show the stored values instead of the defaults.
            If Not SignFound And m_HasSensor And Not DefaultSettings.IgnoreLight Then
                SignFound = True
                rbSensor.Checked = True
                txtMaxBright.Text = CStr(DefaultSettings.MaxBrightness)
                txtMinBright.Text = CStr(DefaultSettings.MinBrightness)
                txtHighRaw.Text = CStr(DefaultSettings.HighRaw)
                txtLowRaw.Text = CStr(DefaultSettings.LowRaw)
                txtEcoMinutes.Text = CStr(DefaultSettings.EcoMinutes)
                chkEcoMode.Checked = CBool(DefaultSettings.EcoMode)
            End If

            ' Fixed is the fallback even when the device lacks fixed brightness, because that
            ' radio is always visible. The stored brightness is only shown if the fixed panel
            ' exists.
            If Not SignFound Then
                SignFound = True
                rbFixed.Checked = True
                If m_HasFixedBright Then
                    txtFixedBright.Text = CStr(DefaultSettings.MaxBrightness)
                End If
            End If


            If m_HasTextColor Then
                ' A stored value missing from the device's list leaves the combo blank and marks
                ' the load as failed.
                If Not SelectComboByValue(Me.cboTextColor, DefaultSettings.TextColor) Then
                    Success = False
                    cboTextColor.SelectedIndex = -1
                End If
            End If

            If m_HasLanguage Then
                If Not SelectComboByValue(Me.cboLanguage, DefaultSettings.Language) Then
                    Success = False
                    cboLanguage.SelectedIndex = -1
                End If
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            'make sure everything is configured right even if an exception happened
            Call SetupForBrightMode()
            Call SetupForEcoMode()
        End Try
    End Function

    ''' <summary>
    ''' Saves the edits as one sign record. It does nothing when there are no changes. It stops
    ''' before touching the database if VerifyData rejects the input, and MsgShown then tells the
    ''' caller that a message was already shown.
    ''' </summary>
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim Success As Boolean
        Dim TransName As String = ""
        Dim [Continue] As Boolean
        Dim DefaultSettings As dbSign = Nothing

        Try
            Success = False
            MsgShown = False
            [Continue] = True

            If Not m_InfoChanged Then
                Success = True
                Exit Try 'No new changes to Save;
            End If

            If Not VerifyData(MsgShown) Then
                [Continue] = False
                Exit Try 'The user entered invalid data. Notify them and return.
            End If


            Me.Cursor = Cursors.WaitCursor

            ' An existing record is updated in place, so fields this form doesn't edit keep their
            ' stored values; otherwise a new record is built from defaults.
            If Not dbAccess.Signs_GetItem(m_MacNum, DefaultSettings) Then
                'No entry yet in signs table. Add it
                DefaultSettings = New dbSign
                Call InitDefaults(DefaultSettings, m_MaxBrightAllowed)
                DefaultSettings.MacNum = m_MacNum
            End If


            ' Every mode field is reset to its default and only the selected mode's values are
            ' laid over it. Switching modes therefore discards the numbers stored for the other
            ' modes; eco minutes, for example, falls back to 5.
            DefaultSettings.IgnoreLight = False
            DefaultSettings.TimedBrightness = False
            DefaultSettings.EcoMode = False
            DefaultSettings.EcoMinutes = 5
            DefaultSettings.MaxBrightness = Math.Min(DEF_SIGN_MAX_BRIGHTNESS, m_MaxBrightAllowed)
            DefaultSettings.MinBrightness = Math.Min(DEF_SIGN_MIN_BRIGHTNESS, m_MaxBrightAllowed)
            DefaultSettings.HighRaw = DEF_SIGN_HIGH_RAW
            DefaultSettings.LowRaw = DEF_SIGN_LOW_RAW

            ' Timed mode stores only the flag; the schedule itself is edited in
            ' frmTimedBrightness.
            If m_HasTimedBright And rbTimed.Checked Then
                DefaultSettings.TimedBrightness = True
            ElseIf m_HasSensor And rbSensor.Checked = True Then
                ' These CInt conversions rely on VerifyData having already checked the same boxes
                ' for this mode.
                DefaultSettings.MaxBrightness = CInt(txtMaxBright.Text)
                DefaultSettings.MinBrightness = CInt(txtMinBright.Text)
                DefaultSettings.HighRaw = CInt(txtHighRaw.Text)
                DefaultSettings.LowRaw = CInt(txtLowRaw.Text)

                If m_HasEcoMode Then
                    DefaultSettings.EcoMode = chkEcoMode.Checked
                    DefaultSettings.EcoMinutes = CInt(txtEcoMinutes.Text)
                End If
            Else
                ' Fixed mode keeps its brightness in MaxBrightness and sets IgnoreLight, which
                ' LoadMainSettings reads back to pick the fixed radio.
                DefaultSettings.IgnoreLight = True
                If m_HasFixedBright Then
                    DefaultSettings.MaxBrightness = CInt(txtFixedBright.Text)
                End If
            End If

            ' This keeps min from exceeding max. For example, saving fixed brightness 3 while the
            ' reset minimum is higher stores a minimum of 3.
            If DefaultSettings.MinBrightness > DefaultSettings.MaxBrightness Then
                DefaultSettings.MinBrightness = DefaultSettings.MaxBrightness
            End If

            If DefaultSettings.LowRaw > DefaultSettings.HighRaw Then
                DefaultSettings.LowRaw = DefaultSettings.HighRaw
            End If

            ' A blank combo leaves the stored color unchanged.
            If m_HasTextColor Then
                If Me.cboTextColor.SelectedItem IsNot Nothing Then
                    DefaultSettings.TextColor = DirectCast(cboTextColor.SelectedItem, clsItemForList).ItemVal
                End If
            End If

            If m_HasLanguage Then
                If Me.cboLanguage.SelectedItem IsNot Nothing Then
                    DefaultSettings.Language = DirectCast(cboLanguage.SelectedItem, clsItemForList).ItemVal
                End If
            End If

            ' The sign record and the box's update-required flag are written together, and any
            ' failure rolls both back.
            If Not dbAccess.Transaction_Begin(TransName) Then
                [Continue] = False
            Else

                If [Continue] Then
                    If Not dbAccess.Signs_AddEdit(DefaultSettings) Then
                        [Continue] = False
                    End If
                End If

                If [Continue] Then
                    If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
                        [Continue] = False
                    End If
                End If

                If Not [Continue] Then
                    Call dbAccess.Transaction_Rollback()
                Else
                    ' Only a successful commit clears the dirty state and tells the main form that
                    ' the device needs an update.
                    Success = dbAccess.Transaction_Commit()

                    If Success Then
                        Call SetChangedState(False)
                        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                    End If
                End If
            End If

        Catch ex As Exception
            ' On an exception the named transaction is rolled back and Success stays False.
            Call dbAccess.Transaction_Rollback(TransName)
            Trace.WriteLine(ex.ToString())
        Finally
            Me.Cursor = Cursors.Default
        End Try

        Return Success
    End Function

    ''' <summary>
    ''' The single point for dirty state: it keeps the main form's pending-changes indicator, the
    ''' Apply/Cancel buttons and m_InfoChanged in step. It returns True unless a control call
    ''' throws.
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

    ''' <summary>
    ''' Hides the whole settings group and button panel when the device has none of the listed sign
    ''' features.
    ''' </summary>
    Private Function SetMainControlStates(ByVal ShowControls As Boolean) As Boolean
        Try
            gbSettings.Visible = ShowControls

            PanelButtons.Visible = ShowControls

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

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
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Each mode's controls can only be used while its radio is checked.
    ''' </summary>
    Private Sub SetupForBrightMode()
        Try
            PanelFixed.Enabled = rbFixed.Checked
            PanelSensor.Enabled = rbSensor.Checked
            cmdTimed.Enabled = rbTimed.Checked

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Shows each control only when its feature exists. The fixed radio always stays visible as the
    ''' fallback mode.
    ''' </summary>
    Private Function SetupForDeviceFeatures() As Boolean
        Try

            SetupForDeviceFeatures = True
            cmdCountdown.Visible = m_HasCountdown
            cmdInformaCast.Visible = m_HasInformaCast

            rbFixed.Visible = True
            PanelFixed.Visible = m_HasFixedBright

            rbSensor.Visible = m_HasSensor
            PanelSensor.Visible = m_HasSensor
            rbTimed.Visible = m_HasTimedBright
            cmdTimed.Visible = m_HasTimedBright


            chkEcoMode.Visible = m_HasEcoMode
            lblEcoMinutes.Visible = m_HasEcoMode
            txtEcoMinutes.Visible = m_HasEcoMode

            'Reposition controls if there is no Sensor
            If m_HasSensor Then
                rbTimed.Top = m_TimedRadioTop
                cmdTimed.Top = m_TimedButtonTop
            Else
                rbTimed.Top = rbSensor.Top
                cmdTimed.Top = rbTimed.Top
            End If

            ' Refreshes MaxLength and the range labels for the limit that LoadMainDevice just set.
            If Not InitializeBrightness() Then
                SetupForDeviceFeatures = False
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            SetupForDeviceFeatures = False
        End Try
    End Function

    ''' <summary>
    ''' The minutes field is usable only while eco mode is checked. Its visibility is handled
    ''' separately in SetupForDeviceFeatures.
    ''' </summary>
    Private Sub SetupForEcoMode()
        Dim EcoEnabled As Boolean

        Try

            EcoEnabled = chkEcoMode.Checked
            lblEcoMinutes.Enabled = EcoEnabled
            txtEcoMinutes.Enabled = EcoEnabled

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the language list from the enum, keeping only the values the device reports, in
    ''' enum declaration order. Each item pairs the numeric value with the enum name, and SaveData
    ''' reads the value back through ItemVal. A null or empty set leaves the list empty. Finally
    ''' always pairs EndUpdate with BeginUpdate and sets visibility from m_HasLanguage, even after
    ''' an error.
    ''' </summary>
    Private Function SetupLanguage(ByVal AvailLanguages As HashSet(Of Integer)) As Boolean
        Dim LangArray As Array
        Dim LangName As String


        Try
            SetupLanguage = True

            cboLanguage.BeginUpdate()
            cboLanguage.Items.Clear()

            If AvailLanguages IsNot Nothing AndAlso AvailLanguages.Count > 0 Then

                LangArray = [Enum].GetValues(GetType(DeviceEnums.SignLanguages))
                If LangArray.Length = 0 Then
                    SetupLanguage = False
                Else
                    For Each LangVal As DeviceEnums.SignColors In LangArray

                        If AvailLanguages.Contains(CInt(LangVal)) Then

                            LangName = [Enum].GetName(GetType(DeviceEnums.SignLanguages), LangVal)
                            If Not String.IsNullOrWhiteSpace(LangName) Then
                                cboLanguage.Items.Add(New clsItemForList(CInt(LangVal), LangName))
                            End If
                        End If
                    Next

                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            SetupLanguage = False
        Finally

            lblLanguage.Visible = m_HasLanguage
            cboLanguage.Visible = m_HasLanguage
            cboLanguage.EndUpdate()

        End Try
    End Function

    ''' <summary>
    ''' Works like SetupLanguage but for colors: it lists the SignColors members the device allows
    ''' and hides the combo and its label when there is no text color feature.
    ''' </summary>
    Private Function SetupTextColor(ByVal AvailColors As HashSet(Of Integer)) As Boolean
        Dim ColorArray As Array
        Dim ColorName As String


        Try
            SetupTextColor = True

            cboTextColor.BeginUpdate()
            cboTextColor.Items.Clear()

            If AvailColors IsNot Nothing AndAlso AvailColors.Count > 0 Then

                ColorArray = [Enum].GetValues(GetType(DeviceEnums.SignColors))
                If ColorArray.Length = 0 Then
                    SetupTextColor = False
                Else
                    For Each ColorVal As DeviceEnums.SignColors In ColorArray

                        If AvailColors.Contains(CInt(ColorVal)) Then
                            ColorName = [Enum].GetName(GetType(DeviceEnums.SignColors), ColorVal)
                            If Not String.IsNullOrWhiteSpace(ColorName) Then
                                cboTextColor.Items.Add(New clsItemForList(CInt(ColorVal), ColorName))
                            End If
                        End If
                    Next


                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            SetupTextColor = False
        Finally

            lblTextColor.Visible = m_HasTextColor
            cboTextColor.Visible = m_HasTextColor
            cboTextColor.EndUpdate()

        End Try
    End Function

    ''' <summary>
    ''' Checks only the fields of the selected mode, in a fixed order, and stops at the first
    ''' problem, since each check runs only while Msg is empty. Valid numbers are written back
    ''' normalized, so " 007" becomes "7". One message is shown, and focus moves to the bad box if
    ''' it is enabled. Timed mode has nothing to check here.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        Dim Focusctrl As Control = Nothing
        Const EcoMin As String = "Eco Minutes"
        Const LowRawDesc As String = "Sensor Low"
        Const HighRawDesc As String = "Sensor High"
        Const MinBrightDesc As String = "Min Brightness"
        Const MaxBrightDesc As String = "Max Brightness"
        Const FixedBrightDesc As String = "Sign Brightness"
        Dim Success As Boolean
        Dim IsTimed As Boolean
        Dim IsSensor As Boolean
        Dim Msg As String
        Dim StrInfo As String
        Dim StrCheck As String
        Dim IsOK As Boolean
        Dim MinVal As Integer
        Dim MaxVal As Integer
        Dim NumVal As Integer

        Try
            Me.Cursor = Cursors.WaitCursor

            Success = False
            MsgShown = False
            Msg = ""
            MinVal = 0
            MaxVal = 0

            StrCheck = "A valid value for the {0} setting is required."

            ' Each flag stays False when its feature is missing, so a checked but hidden radio
            ' can't select that mode.
            If m_HasTimedBright Then
                IsTimed = rbTimed.Checked
            End If

            If m_HasSensor Then
                IsSensor = rbSensor.Checked
            End If

            If IsSensor Then

                'Make sure max brightness is valid
                If Msg = "" And Not MsgShown Then
                    IsOK = False
                    StrInfo = Trim(txtMaxBright.Text)
                    If IsDigitString(StrInfo) Then
                        NumVal = CInt(StrInfo)
                        If NumVal >= 1 And NumVal <= m_MaxBrightAllowed Then
                            IsOK = True
                            MaxVal = NumVal
                            txtMaxBright.Text = CStr(NumVal)
                        End If
                    End If
                    If Not IsOK Then
                        Msg = String.Format(StrCheck, MaxBrightDesc)
                        Focusctrl = txtMaxBright
                    End If
                End If

                'Make sure min brightness is valid
                If Msg = "" And Not MsgShown Then
                    IsOK = False
                    StrInfo = Trim(txtMinBright.Text)
                    If IsDigitString(StrInfo) Then
                        NumVal = CInt(StrInfo)
                        If NumVal >= 1 And NumVal <= m_MaxBrightAllowed Then
                            IsOK = True
                            MinVal = NumVal
                            txtMinBright.Text = CStr(NumVal)
                        End If
                    End If
                    If Not IsOK Then
                        Msg = String.Format(StrCheck, MinBrightDesc)
                        Focusctrl = txtMinBright
                    End If
                End If

                ' For example, max 6 with min 8 fails here, and focus goes to the min box.
                If Msg = "" And Not MsgShown Then
                    If MinVal > MaxVal Then
                        Msg = "The Min Brightness cannot be greater than the Max Brightness."
                        Focusctrl = txtMinBright
                    End If
                End If

                ' Both are reset so the raw sensor comparison below uses only the raw values.
                MinVal = 0
                MaxVal = 0

                'Make sure sensor high raw is valid
                If Msg = "" And Not MsgShown Then
                    IsOK = False
                    StrInfo = Trim(txtHighRaw.Text)
                    If IsDigitString(StrInfo) Then
                        NumVal = CInt(StrInfo)
                        If NumVal >= SIGN_RAW_MIN And NumVal <= SIGN_RAW_MAX Then
                            IsOK = True
                            MaxVal = NumVal
                            txtHighRaw.Text = CStr(NumVal)
                        End If
                    End If
                    If Not IsOK Then
                        Msg = String.Format(StrCheck, HighRawDesc)
                        Focusctrl = txtHighRaw
                    End If
                End If

                'Make sure sensor low raw is valid
                If Msg = "" And Not MsgShown Then
                    IsOK = False
                    StrInfo = Trim(txtLowRaw.Text)
                    If IsDigitString(StrInfo) Then
                        NumVal = CInt(StrInfo)
                        If NumVal >= SIGN_RAW_MIN And NumVal <= SIGN_RAW_MAX Then
                            IsOK = True
                            MinVal = NumVal
                            txtLowRaw.Text = CStr(NumVal)
                        End If
                    End If
                    If Not IsOK Then
                        Msg = String.Format(StrCheck, LowRawDesc)
                        Focusctrl = txtLowRaw
                    End If
                End If

                If Msg = "" And Not MsgShown Then
                    If MinVal > MaxVal Then
                        Msg = "The Sensor Low value cannot be greater than the Sensor High."
                        Focusctrl = txtLowRaw
                    End If
                End If

                If Msg = "" And Not MsgShown Then
                    If m_HasEcoMode Then
                        IsOK = False
                        StrInfo = Trim(txtEcoMinutes.Text)
                        If IsDigitString(StrInfo) Then
                            NumVal = CInt(StrInfo)
                            If NumVal >= 0 And NumVal <= 30 Then
                                IsOK = True
                                txtEcoMinutes.Text = CStr(NumVal)
                            End If
                        End If
                        ' Invalid minutes block the save only when eco mode is on; otherwise they
                        ' are quietly replaced with the default.
                        If Not IsOK Then
                            If chkEcoMode.Checked Then
                                Msg = String.Format(StrCheck, EcoMin)
                                Focusctrl = txtEcoMinutes
                            Else
                                'For Eco disabled case make invalid timer a non-issue
                                txtEcoMinutes.Text = CStr(DEF_SIGN_ECO_MINUTES)
                            End If
                        End If
                    End If
                End If

            End If

            ' Fixed brightness is checked only when neither sensor nor timed mode applies, and
            ' only if the device has that feature.
            If Not IsSensor And Not IsTimed Then
                'Make sure sign brightness is valid
                If m_HasFixedBright Then
                    If Msg = "" And Not MsgShown Then
                        IsOK = False
                        StrInfo = Trim(txtFixedBright.Text)
                        If IsDigitString(StrInfo) Then
                            NumVal = CInt(StrInfo)
                            If NumVal >= 1 And NumVal <= m_MaxBrightAllowed Then
                                IsOK = True
                                txtFixedBright.Text = CStr(NumVal)
                            End If
                        End If
                        If Not IsOK Then
                            Msg = String.Format(StrCheck, FixedBrightDesc)
                            Focusctrl = txtFixedBright
                        End If
                    End If
                End If
            End If

            If Msg = "" And Not MsgShown Then
                Success = True
            Else
                ' MsgShown prevents a second message. The cursor is reset before the dialog so the
                ' wait cursor doesn't stay up while the message is shown.
                If Not MsgShown Then
                    MsgShown = True
                    Me.Cursor = Cursors.Default
                    MsgBox(Msg, MsgBoxStyle.Exclamation, "Invalid Data")
                    If Focusctrl IsNot Nothing AndAlso Focusctrl.Enabled Then
                        Focusctrl.Focus()
                    End If
                End If
            End If

            Return Success

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return Success
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function
End Class
