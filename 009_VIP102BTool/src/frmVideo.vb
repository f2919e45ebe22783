Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' Video page for the device with MacNum (Video tab of video devices). The phone system and the
''' video settings the device reported (VIDEOCONFIG) are chosen from the values the device offers
''' (VIDEOPARAMS); the DVR stream settings are typed in. Apply saves them and flags the device.
''' </summary>
Friend Class frmVideo

    ''' <summary>
    ''' Device key used for every read and write on this page. It starts empty until MacNum is set.
    ''' </summary>
    Private m_MacNum As String = ""
    ''' <summary>
    ''' Mirrors whether Apply and Cancel are enabled. SaveData returns True at once while this is
    ''' False.
    ''' </summary>
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' While True, change handlers ignore events raised by code filling the controls, so loading or
    ''' refilling never counts as a user edit or writes into a row.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    Private m_Scaler As New GuiScaler
    ''' <summary>
    ''' Rows whose typed value is not a whole number; Apply refuses them.
    ''' </summary>
    Private m_BadRows As New HashSet(Of ListViewItem)

    Public Sub New()
        ' Designer setup can raise TextChanged and SelectedIndexChanged; suppressing them here
        ' keeps the new form from starting out marked as changed.
        m_IgnoreClicks = True
        InitializeComponent()
        m_IgnoreClicks = False
    End Sub

    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            ' The scaler takes the new factor before SetupButtonImages reads UseLargeImages, so
            ' the button images are chosen after the current scale is known.
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()
            GuiScaler.ScaleListViewColumns(lvConfig, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmVideo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' LoadData restores the ignore flag it found, which is True here; the Finally below is
            ' what turns event handling on after the first load.
            m_IgnoreClicks = True
            SetChangedState(False)
            LoadData(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' Set before the form loads, because Load reads the main record, the video settings and the
    ''' offered values by this value.
    ''' </summary>
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            ApplyChanges()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Reloading from the database discards unsaved edits and bad rows, and LoadData leaves
            ' the page unchanged.
            LoadData(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub FieldChanged(ByVal eventSender As Object, ByVal e As EventArgs) Handles cboPhoneSystem.SelectedIndexChanged, _
        txtDvrStream.TextChanged, txtDvrDest.TextChanged, txtDvrPort.TextChanged, txtDvrRtpPload.TextChanged
        Try
            If m_IgnoreClicks Then Exit Sub
            ' Any edit to the phone system or DVR fields enables Apply and Cancel and tells the
            ' main form that changes are pending.
            SetChangedState(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lvConfig_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvConfig.SelectedIndexChanged
        Try
            ' Refills the value box for the newly selected row; during loads LoadData calls
            ' SetupValueCombo itself instead.
            If Not m_IgnoreClicks Then SetupValueCombo()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cboValue_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboValue.SelectedIndexChanged, cboValue.TextChanged
        Dim TmpVal As Integer
        Try
            ' The value box edits only the first selected row, and only when the change comes from
            ' the user.
            If m_IgnoreClicks OrElse lvConfig.SelectedItems.Count = 0 Then Exit Sub

            Dim lvItem As ListViewItem = lvConfig.SelectedItems(0)
            ' The Tag object is edited in place, so the row keeps its pending value until Apply or
            ' Cancel.
            Dim Rec As dbVideoConfig = CType(lvItem.Tag, dbVideoConfig)

            ' SetupValueCombo picks the style: DropDownList when the device offers values for this
            ' setting, DropDown when the value is typed.
            If cboValue.DropDownStyle = ComboBoxStyle.DropDownList Then
                If cboValue.SelectedItem Is Nothing Then Exit Sub
                Rec.ItemValue = CType(cboValue.SelectedItem, clsItemForList).ItemVal
                lvItem.SubItems(2).Text = CType(cboValue.SelectedItem, clsItemForList).ItemDesc
                m_BadRows.Remove(lvItem)
            ElseIf Integer.TryParse(Trim(cboValue.Text), TmpVal) AndAlso TmpVal >= 0 Then
                Rec.ItemValue = TmpVal
                lvItem.SubItems(2).Text = CStr(TmpVal)
                m_BadRows.Remove(lvItem)
            Else
                lvItem.SubItems(2).Text = cboValue.Text
                m_BadRows.Add(lvItem)
            End If

            SetChangedState(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub NumBoxKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtDvrStream.KeyPress, txtDvrPort.KeyPress, txtDvrRtpPload.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            ' The digit filter rejects a key by leaving KeyAscii at 0, which marks the key handled
            ' so it never reaches the box. An exception also swallows the key.
            Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    Private Sub IPBoxKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtDvrDest.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            ' Same scheme as NumBoxKeyPress, but with the filter for address characters.
            Allow_IPDigits_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    Private Function ApplyChanges() As Boolean
        Dim RetVal As Boolean
        Dim MsgShown As Boolean
        Try
            ' SaveData reports whether it already showed a message. The generic message covers
            ' silent failures such as a transaction that cannot begin or a failed database step.
            RetVal = SaveData(MsgShown)
            If Not RetVal And Not MsgShown Then
                MsgBox("Modified video settings could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return RetVal
    End Function

    Private Function GetParamName(ByVal ParamType As Integer) As String
        Select Case CType(ParamType, VideoParamTypes)
            Case VideoParamTypes.PhoneSystem
                Return "Phone System"
            Case VideoParamTypes.Resolution
                Return "Video Resolution"
            Case VideoParamTypes.SIPStream
                Return "SIP Stream"
            Case VideoParamTypes.Profile
                Return "Profile"
            Case VideoParamTypes.Level
                Return "Level"
            Case VideoParamTypes.BitRate
                Return "Target Bit Rate"
            Case VideoParamTypes.RateControl
                Return "Rate Control"
            Case Else
                ' Any type not listed above shows as "Setting " followed by its number, so rows
                ' for unnamed types still get a label.
                Return "Setting " & ParamType
        End Select
    End Function

    ''' <summary>
    ''' The values the device offers for ParamType, by value.
    ''' </summary>
    Private Function GetParams(ByVal ParamType As Integer) As Dictionary(Of Integer, dbVideoParam)
        Dim Params As Dictionary(Of Integer, dbVideoParam) = Nothing
        ' A failed read or a missing dictionary gives an empty one. Callers never test for
        ' Nothing, and an empty result makes SetupValueCombo switch to typed entry.
        If Not dbAccess.VideoParams_GetItems(m_MacNum, ParamType, Params) OrElse Params Is Nothing Then
            Params = New Dictionary(Of Integer, dbVideoParam)
        End If
        Return Params
    End Function

    Public Function LoadData(ByVal InitDevice As Boolean) As Boolean
        ' The caller's ignore flag is saved and restored in Finally, so a call made during Load
        ' does not turn event handling back on early.
        Dim PrevIgnoreClicks As Boolean = m_IgnoreClicks
        Dim RetVal As Boolean = True
        Dim MainRec As dbVideoMain = Nothing
        Dim ConfigRecs As List(Of dbVideoConfig) = Nothing
        Dim Params As Dictionary(Of Integer, dbVideoParam)
        Dim lvItem As ListViewItem

        Try
            m_IgnoreClicks = True
            ' The rows are rebuilt below, so error entries for old rows are dropped.
            m_BadRows.Clear()

            ' Phone system choices and the stored main record
            If Not dbAccess.VideoMain_GetItem(m_MacNum, MainRec) OrElse MainRec Is Nothing Then
                ' With no stored record, the page shows defaults for this device, and the first
                ' Apply adds the record.
                MainRec = New dbVideoMain
                InitDefaults(MainRec)
                MainRec.MacNum = m_MacNum
            End If

            cboPhoneSystem.Items.Clear()
            Params = GetParams(CInt(VideoParamTypes.PhoneSystem))
            For Each Param As dbVideoParam In Params.Values
                cboPhoneSystem.Items.Add(New clsItemForList(Param.ItemValue, Param.ItemDesc))
            Next
            ' A stored value the device no longer offers is still added, so it can be selected.
            ' For example, a stored 5 that is not offered appears as "Phone System 5".
            If Not Params.ContainsKey(MainRec.PhoneSystem) Then
                cboPhoneSystem.Items.Add(New clsItemForList(MainRec.PhoneSystem, "Phone System " & MainRec.PhoneSystem))
            End If
            SelectComboByValue(cboPhoneSystem, MainRec.PhoneSystem)

            txtDvrStream.Text = CStr(MainRec.DvrStream)
            txtDvrDest.Text = MainRec.DvrDest
            ' A port of 0 or less shows as an empty box; SaveData accepts an empty port while the
            ' DVR stream is 0.
            txtDvrPort.Text = If(MainRec.DvrPort > 0, CStr(MainRec.DvrPort), "")
            txtDvrRtpPload.Text = CStr(MainRec.DvrRtpPload)

            ' Video settings as the device reported them
            lvConfig.BeginUpdate()
            Try
                lvConfig.Items.Clear()
                ' A failed read marks the load as failed, but rows from any list that came back
                ' are still shown.
                If Not dbAccess.VideoConfig_GetItems(m_MacNum, ConfigRecs) Then RetVal = False
                If ConfigRecs IsNot Nothing Then
                    For Each Rec As dbVideoConfig In ConfigRecs
                        Params = GetParams(Rec.ParamType)
                        lvItem = New ListViewItem(GetParamName(Rec.ParamType))
                        ' Stream 0 shows a blank stream column.
                        lvItem.SubItems.Add(If(Rec.StreamID > 0, CStr(Rec.StreamID), ""))
                        If Params.ContainsKey(Rec.ItemValue) Then
                            lvItem.SubItems.Add(Params(Rec.ItemValue).ItemDesc)
                        Else
                            lvItem.SubItems.Add(CStr(Rec.ItemValue))
                        End If
                        ' The row works on a clone, so edits do not reach the loaded record list.
                        ' Cancel rebuilds the rows from the database.
                        lvItem.Tag = Rec.Clone()
                        lvConfig.Items.Add(lvItem)
                    Next
                End If
            Finally
                lvConfig.EndUpdate()
            End Try

            If InitDevice Or lvConfig.Items.Count > 0 Then
                ' The first row, when there is one, is selected so the value box has a row to
                ' edit.
                If lvConfig.Items.Count > 0 Then lvConfig.Items(0).Selected = True
            End If
            ' Selection events are ignored during the load, so the value box is filled here
            ' directly.
            SetupValueCombo()

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' This runs after every control is filled and even if the load fails, so Apply and
            ' Cancel always start disabled.
            SetChangedState(False)
            m_IgnoreClicks = PrevIgnoreClicks
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' True when nothing changed or everything was committed. MsgShown tells the caller that a
    ''' message was already shown, so no generic one follows.
    ''' </summary>
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim RetVal As Boolean = False
        Dim SavedOK As Boolean = True
        Dim TrxID As String = ""
        Dim ErrMsg As String = ""
        Dim ErrCtrl As Control = Nothing
        Dim TmpVal As Integer
        Dim NotUsed As Boolean

        Try
            MsgShown = False
            ' With nothing changed, no validation or database work happens and the save counts as
            ' a success.
            If Not m_InfoChanged Then Return True

            ' A fresh default record is built rather than reusing the loaded one, so every field
            ' this page does not set keeps the InitDefaults value.
            Dim MainRec As New dbVideoMain
            InitDefaults(MainRec)
            MainRec.MacNum = m_MacNum
            If cboPhoneSystem.SelectedItem IsNot Nothing Then
                MainRec.PhoneSystem = CType(cboPhoneSystem.SelectedItem, clsItemForList).ItemVal
            End If

            ' The checks run in order, and each one after this runs only while no error has been
            ' found. Only the first problem is reported and focused.
            If Not Integer.TryParse(Trim(txtDvrStream.Text), TmpVal) OrElse TmpVal < 0 Then
                ErrMsg = "A DVR stream number is required ( 0 turns the stream off )."
                ErrCtrl = txtDvrStream
            Else
                MainRec.DvrStream = TmpVal
            End If

            If ErrMsg = "" Then
                MainRec.DvrDest = Trim(txtDvrDest.Text)
                ' The destination is checked only while the stream is on; a plain IP string or a
                ' multicast address is accepted.
                If MainRec.DvrStream > 0 AndAlso Not (ValidIPString(MainRec.DvrDest) OrElse ValidMulticast(MainRec.DvrDest)) Then
                    ErrMsg = "A valid destination address is required for the DVR stream."
                    ErrCtrl = txtDvrDest
                End If
            End If

            If ErrMsg = "" Then
                If ValidPort(Trim(txtDvrPort.Text), True) Then
                    MainRec.DvrPort = CInt(Trim(txtDvrPort.Text))
                ElseIf MainRec.DvrStream > 0 Or Trim(txtDvrPort.Text).Length > 0 Then
                    ErrMsg = "A Port between 1 and 65535 is required for the DVR stream."
                    ErrCtrl = txtDvrPort
                End If
            End If

            If ErrMsg = "" Then
                ' The payload must fall in the dynamic RTP range, so 95 or 128 is refused, as is
                ' empty text.
                If Integer.TryParse(Trim(txtDvrRtpPload.Text), TmpVal) AndAlso TmpVal >= 96 AndAlso TmpVal <= 127 Then
                    MainRec.DvrRtpPload = TmpVal
                Else
                    ErrMsg = "An RTP payload type between 96 and 127 is required."
                    ErrCtrl = txtDvrRtpPload
                End If
            End If

            If ErrMsg = "" AndAlso m_BadRows.Count > 0 Then
                ' Bad rows are checked last. The first one found is selected, which refills the
                ' value box with its typed text, and the focus goes there.
                Dim BadRow As ListViewItem = m_BadRows.First()
                ErrMsg = "A whole number is required for the " & BadRow.Text & " setting."
                BadRow.Selected = True
                ErrCtrl = cboValue
            End If

            If ErrMsg <> "" Then
                ' Tells ApplyChanges that a specific message was shown, so no generic one follows.
                MsgShown = True
                MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                If ErrCtrl IsNot Nothing Then ErrCtrl.Focus()
                Return False
            End If

            Dim ConfigRecs As New List(Of dbVideoConfig)
            For Each lvItem As ListViewItem In lvConfig.Items
                ' The records are cloned again and stamped with this device's key, so the saved
                ' list stays separate from the row Tags.
                Dim Rec As dbVideoConfig = CType(lvItem.Tag, dbVideoConfig).Clone()
                Rec.MacNum = m_MacNum
                ConfigRecs.Add(Rec)
            Next

            Cursor = Cursors.WaitCursor
            ' If the transaction cannot begin, the result is False with no message shown. The
            ' Finally still restores the cursor.
            If Not dbAccess.Transaction_Begin(TrxID) Then Return False

            ' Each step runs only if all earlier ones succeeded. The stored settings are deleted
            ' and then re-added, so the saved set matches the rows exactly, and the device is then
            ' flagged for update in the same transaction.
            If SavedOK AndAlso Not dbAccess.VideoMain_AddEdit(MainRec) Then SavedOK = False
            If SavedOK AndAlso Not dbAccess.VideoConfig_Delete(m_MacNum, NotUsed) Then SavedOK = False
            If SavedOK AndAlso Not dbAccess.VideoConfig_Add(ConfigRecs) Then SavedOK = False
            If SavedOK AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then SavedOK = False

            If Not SavedOK Then
                dbAccess.Transaction_Rollback()
                Return False
            End If

            ' Only after a successful commit is the page marked unchanged and the main form told
            ' that this device needs an update.
            RetVal = dbAccess.Transaction_Commit()
            If RetVal Then
                SetChangedState(False)
                frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
            End If

        Catch ex As Exception
            RetVal = False
            ' An exception rolls back the transaction begun above, identified by its id.
            dbAccess.Transaction_Rollback(TrxID)
            Trace.WriteLine(ex.ToString)
        Finally
            Cursor = Cursors.Default
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Apply and Cancel are enabled only while changes are pending, and the main form is told the
    ''' same state.
    ''' </summary>
    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
        Try
            ' The main form is told first. If that throws, the buttons and m_InfoChanged keep
            ' their old state and the result is False.
            frmMaine.DefInstance.SetChangesPending(ChangedState)
            cmdApply.Enabled = ChangedState
            cmdCancel.Enabled = ChangedState
            m_InfoChanged = ChangedState
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Sub SetupButtonImages()
        Try
            ' Picks the large or small images to match the scaler's current choice. This is called
            ' again on every rescale.
            If m_Scaler.UseLargeImages Then
                cmdApply.Image = My.Resources.ApplyLarge
                cmdCancel.Image = My.Resources.CancelLarge
            Else
                cmdApply.Image = My.Resources.ApplySmall
                cmdCancel.Image = My.Resources.CancelSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Offers the values of the selected setting. A setting the device lists no values for takes
    ''' a typed whole number.
    ''' </summary>
    Private Sub SetupValueCombo()
        ' Clearing and refilling raises cboValue events. Ignoring them stops those events from
        ' writing an empty or half-set value into the selected row.
        Dim PrevIgnore As Boolean = m_IgnoreClicks
        Try
            m_IgnoreClicks = True
            cboValue.Items.Clear()
            cboValue.Text = ""

            ' With no row selected the box is emptied and disabled, so no edit can be aimed at a
            ' missing row.
            If lvConfig.SelectedItems.Count = 0 Then
                cboValue.Enabled = False
                Exit Sub
            End If

            Dim lvItem As ListViewItem = lvConfig.SelectedItems(0)
            Dim Rec As dbVideoConfig = CType(lvItem.Tag, dbVideoConfig)
            Dim Params As Dictionary(Of Integer, dbVideoParam) = GetParams(Rec.ParamType)

            cboValue.Enabled = True
            ' When the device offers values, only those can be chosen. Otherwise a whole number is
            ' typed, and the box starts with the row's text, including any invalid text still
            ' listed in m_BadRows.
            If Params.Count > 0 Then
                cboValue.DropDownStyle = ComboBoxStyle.DropDownList
                For Each Param As dbVideoParam In Params.Values
                    cboValue.Items.Add(New clsItemForList(Param.ItemValue, Param.ItemDesc))
                Next
                SelectComboByValue(cboValue, Rec.ItemValue)
            Else
                cboValue.DropDownStyle = ComboBoxStyle.DropDown
                cboValue.Text = lvItem.SubItems(2).Text
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = PrevIgnore
        End Try
    End Sub

End Class
