' Shows a dialog for editing four volume offsets on one device channel: ring tone, ringback,
' privacy and pre-announcement. The caller assigns MacNum and ChannelNum before the form loads. On
' load, LoadData reads the device's supported features and the channel record, shows only the
' panels whose feature has a valid range, and records the starting slider values. Moving a slider
' updates its label, which is highlighted while the slider sits at its loaded value; Refresh
' restores those values and Defaults sets zero. OK calls SaveData, which writes only changed,
' supported offsets in one transaction and marks the box as needing an update.
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataItems

Friend Class frmToneOffsets
  ''' <summary>
  ''' Identify the device and channel. Both must be set through the properties before Load, because
  ''' LoadData and SaveData read these fields directly.
  ''' </summary>
  Private m_MacNum As String
  Private m_ChannelNum As Integer
  ''' <summary>
  ''' Holds the features whose panel LoadData made visible. SaveData writes only offsets in this
  ''' set, and an empty set shows lblNone and disables Defaults.
  ''' </summary>
  Private m_ValidTones As HashSet(Of FeatureTypes)
  ''' <summary>
  ''' Slider values captured at the end of LoadData, after each has been clamped to its slider's
  ''' range. Refresh restores these values, and UpdateSliderInfo compares against them.
  ''' </summary>
  Private m_InitRingTone As Integer = 0
  Private m_InitRingback As Integer = 0
  Private m_InitPrivacy As Integer = 0
  Private m_InitPreAnn As Integer = 0
  ''' <summary>
  ''' InitColor marks a value label whose slider is at its loaded value; BaseColor marks a changed
  ''' one.
  ''' </summary>
  Private ReadOnly InitColor As Color = Color.RoyalBlue
  Private ReadOnly BaseColor As Color = SystemColors.ControlText
  Private m_Scaler As New GuiScaler

  ''' <summary>
  ''' The scaler's factor is updated before SetupButtonImages runs, so the large or small image
  ''' choice follows the new scale.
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
  ''' m_ValidTones is created here, before LoadData fills it; SaveData depends on it existing.
  ''' </summary>
  Private Sub frmToneOffsets_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Try
      Me.Icon = My.Resources.BoxGray
      m_ValidTones = New HashSet(Of FeatureTypes)
      LoadData()
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Public Property MacNum() As String
    Get
      Return m_MacNum
    End Get
    Set(ByVal Value As String)
      m_MacNum = Value
    End Set
  End Property

  Public Property ChannelNum() As Integer
    Get
      Return m_ChannelNum
    End Get
    Set(ByVal Value As Integer)
      m_ChannelNum = Value
    End Set
  End Property

  Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
    Try
      Me.Close()
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' The dialog closes only on a successful save, so a failure keeps the user's edits on screen.
  ''' SaveData also returns True when nothing needed writing.
  ''' </summary>
  Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
    Try
      If SaveData() = True Then
        Me.Close()
      Else
        MsgBox("The Volume Offset Settings could not be modified at this time.", MsgBoxStyle.Exclamation, "Data Error")
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Each zero is clamped by SetVolumeValue if it falls outside a slider's range. Any actual change
  ''' raises ValueChanged, which refreshes the labels.
  ''' </summary>
  Private Sub cmdDefaults_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDefaults.Click
    Try
      SetVolumeValue(tbRingTone, 0)
      SetVolumeValue(tbRingback, 0)
      SetVolumeValue(tbPrivacy, 0)
      SetVolumeValue(tbPreAnn, 0)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Refresh is disabled after the values are restored, because the ValueChanged handlers re-enable
  ''' it through UpdateSliderInfo.
  ''' </summary>
  Private Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRefresh.Click
    Try
      SetVolumeValue(tbRingTone, m_InitRingTone)
      SetVolumeValue(tbRingback, m_InitRingback)
      SetVolumeValue(tbPrivacy, m_InitPrivacy)
      SetVolumeValue(tbPreAnn, m_InitPreAnn)
      cmdRefresh.Enabled = False
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Each slider handler passes its own loaded value, so the label style reflects whether that
  ''' slider differs from it.
  ''' </summary>
  Private Sub tbRingTone_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbRingTone.ValueChanged
    Try
      UpdateSliderInfo(tbRingTone, lblRingToneVal, m_InitRingTone)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub tbRingback_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbRingback.ValueChanged
    Try
      UpdateSliderInfo(tbRingback, lblRingbackVal, m_InitRingback)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub tbPrivacy_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbPrivacy.ValueChanged
    Try
      UpdateSliderInfo(tbPrivacy, lblPrivacyVal, m_InitPrivacy)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  Private Sub tbPreAnn_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbPreAnn.ValueChanged
    Try
      UpdateSliderInfo(tbPreAnn, lblPreAnnVal, m_InitPreAnn)
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Returns False when the feature set or the channel record cannot be read, but still fills the
  ''' form. A missing channel record is replaced by defaults from InitDefaults.
  ''' </summary>
  Private Function LoadData() As Boolean
    Dim RetVal As Boolean
    Dim DevType As Integer
    Dim SupportSet As FeatureSet = Nothing
    Dim RangeInfo As RangeInfo
    Dim FeatValue As Integer
    Dim ctlTrack As TrackBar
    Dim ctlPanel As Panel
    Dim SupportFeat As FeatureTypes
    Dim SupportsValue As Boolean
    Dim tmpDB As dbChannel = Nothing
    Dim FeatList As List(Of FeatureTypes)
    Dim CurTop As Integer
    Dim HeightInc As Integer
    Dim Index As Integer

    Try
      RetVal = True
      m_ValidTones.Clear()
      lblNone.Visible = False
      PanelRingTone.Visible = False
      PanelRingback.Visible = False
      PanelPrivacy.Visible = False
      PanelPreAnn.Visible = False
      ' Visible panels are stacked from the first panel's designed top, using the designed gap
      ' between the first two panels. For example, with tops of 20 and 60 the step is 40; if only
      ' Privacy and PreAnn are supported, they land at 20 and 60 with no gap.
      CurTop = PanelRingTone.Top
      HeightInc = PanelRingback.Top - PanelRingTone.Top

      FeatList = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.VolumeOffset)
      ' If this read fails, SupportSet stays Nothing, so every panel stays hidden.
      If (dbAccess.Features_GetDeviceSet(SupportSet, m_MacNum, FeatList, False) = False) Then RetVal = False

      DevType = dbAccess.Boxes_GetDeviceType(m_MacNum)
      SetChannelLabel(DevType)

      If dbAccess.Channels_GetItem(tmpDB, m_MacNum, m_ChannelNum) = False Then
        RetVal = False
        tmpDB = New dbChannel
        Call InitDefaults(tmpDB, DevType)
        tmpDB.MacNum = Me.MacNum
        tmpDB.Channel = Me.ChannelNum
      End If

      For Index = 1 To 4
        ctlTrack = Nothing
        ctlPanel = Nothing
        FeatValue = 0
        SupportsValue = False
        SupportFeat = Nothing
        Select Case Index
          Case 1
            ctlTrack = tbRingTone
            ctlPanel = PanelRingTone
            FeatValue = tmpDB.RingToneVolume
            SupportFeat = FeatureTypes.VolOffset_RingTone
          Case 2
            ctlTrack = tbRingback
            ctlPanel = PanelRingback
            FeatValue = tmpDB.RingbackVolume
            SupportFeat = FeatureTypes.VolOffset_Ringback
          Case 3
            ctlTrack = tbPrivacy
            ctlPanel = PanelPrivacy
            FeatValue = tmpDB.PrivacyVolume
            SupportFeat = FeatureTypes.VolOffset_Privacy
          Case 4
            ctlTrack = tbPreAnn
            ctlPanel = PanelPreAnn
            FeatValue = tmpDB.PreAnnVolume
            SupportFeat = FeatureTypes.VolOffset_PreAnn
        End Select

        If (ctlPanel Is Nothing = False) Then
          If (ctlTrack Is Nothing = False) Then
            ' A default range of -12 to 12 is applied before the support check, so every slider
            ' clamps its value even when its feature is unsupported.
            ctlTrack.Minimum = -12
            ctlTrack.Maximum = 12

            ' A panel counts as supported only when the device supports the feature and reports a
            ' valid range; that range then replaces the default.
            If (SupportSet Is Nothing = False) And (SupportFeat <> 0) AndAlso
              (SupportSet.Supports(SupportFeat) = True) Then
              RangeInfo = SupportSet.GetFeatRangeInfo(SupportFeat)
              If (RangeInfo Is Nothing = False) AndAlso (RangeInfo.ValidRange = True) Then
                ctlTrack.Minimum = CType(RangeInfo.MinValue, Integer)
                ctlTrack.Maximum = CType(RangeInfo.MaxValue, Integer)
                SupportsValue = True
              End If
            End If

            ' The stored value is clamped into the slider range. For example, a stored 15 on a -12
            ' to 12 slider shows 12, and 12 becomes the loaded value.
            SetVolumeValue(ctlTrack, FeatValue)
          End If

          If SupportsValue = True Then
            ctlPanel.Visible = True
            ctlPanel.Top = CurTop
            CurTop = CurTop + HeightInc

            m_ValidTones.Add(SupportFeat)
          Else
            ctlPanel.Visible = False
          End If
        End If
      Next Index

      ' The loaded values come from the sliders after clamping, not from the record, so Refresh
      ' returns to what was first displayed.
      m_InitRingTone = tbRingTone.Value
      m_InitRingback = tbRingback.Value
      m_InitPrivacy = tbPrivacy.Value
      m_InitPreAnn = tbPreAnn.Value
      ' The handlers are called directly because ValueChanged fires only on a change. This gives
      ' every label its text and style, even for sliders that kept their value.
      tbRingTone_ValueChanged(tbRingTone, New EventArgs)
      tbRingback_ValueChanged(tbRingback, New EventArgs)
      tbPrivacy_ValueChanged(tbPrivacy, New EventArgs)
      tbPreAnn_ValueChanged(tbPreAnn, New EventArgs)

    Catch ex As Exception
      RetVal = False
      Trace.WriteLine(ex.ToString)
    Finally
      ' Refresh is disabled here because the handler calls above enabled it. This runs even after
      ' an exception, so lblNone still appears when no panel is shown.
      Me.cmdRefresh.Enabled = False
      If m_ValidTones.Count = 0 Then
        lblNone.Visible = True
        lblNone.ForeColor = modVIPTool.WORK_COLOR
        cmdDefaults.Enabled = False
      End If
    End Try
    Return RetVal
  End Function

  ''' <summary>
  ''' Re-reads the channel record and collects only offsets that differ from it and belong to
  ''' m_ValidTones. Returns True without writing when no panel is shown or nothing changed.
  ''' </summary>
  Private Function SaveData() As Boolean
    Dim RetVal As Boolean
    Dim AddSuccess As Boolean = True
    Dim FuncDesc As String = ""
    Dim Index As Integer
    Dim SetValue As Integer
    Dim ExistValue As Integer
    Dim SetFeat As FeatureTypes
    Dim tmpDB As dbChannel = Nothing

    Try
      RetVal = True
      Me.Cursor = Cursors.WaitCursor
      If m_ValidTones.Count > 0 Then
        If (dbAccess.Channels_GetItem(tmpDB, m_MacNum, m_ChannelNum) = False) Then
          RetVal = False
        Else
          Dim DBDict As Dictionary(Of FeatureTypes, Integer) = New Dictionary(Of FeatureTypes, Integer)

          For Index = 1 To 4
            SetValue = 0
            ExistValue = 0
            SetFeat = Nothing

            Select Case Index
              Case 1
                SetValue = tbRingTone.Value
                ExistValue = tmpDB.RingToneVolume
                SetFeat = FeatureTypes.VolOffset_RingTone
              Case 2
                SetValue = tbRingback.Value
                ExistValue = tmpDB.RingbackVolume
                SetFeat = FeatureTypes.VolOffset_Ringback
              Case 3
                SetValue = tbPrivacy.Value
                ExistValue = tmpDB.PrivacyVolume
                SetFeat = FeatureTypes.VolOffset_Privacy
              Case 4
                SetValue = tbPreAnn.Value
                ExistValue = tmpDB.PreAnnVolume
                SetFeat = FeatureTypes.VolOffset_PreAnn
            End Select

            ' An unsupported feature is never written, even if its slider value differs from the
            ' record.
            If SetValue <> ExistValue AndAlso m_ValidTones.Contains(SetFeat) Then
              DBDict.Add(SetFeat, SetValue)
            End If
          Next Index

          If DBDict.Count > 0 Then
            ' The offsets are written first, then the box is flagged as needing an update. Any
            ' failure rolls both back, and the main form is notified only after a successful
            ' commit.
            If (dbAccess.Transaction_Begin(FuncDesc) = False) Then
              RetVal = False
            Else
              If (RetVal = True) Then
                If (dbAccess.Channels_SetToneOffsets(m_MacNum, m_ChannelNum, DBDict) = False) Then
                  RetVal = False
                End If
              End If

              If (RetVal = True) Then
                If (dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False) Then
                  RetVal = False
                End If
              End If

              If RetVal = False Then
                dbAccess.Transaction_Rollback()
              Else
                RetVal = dbAccess.Transaction_Commit()
                If (RetVal = True) Then
                  frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                End If
              End If
            End If
          End If
        End If
      End If

    Catch ex As Exception
      RetVal = False
      ' An exception rolls back using the description filled in by Transaction_Begin.
      dbAccess.Transaction_Rollback(FuncDesc)
      Trace.WriteLine(ex.ToString)
    Finally
      Me.Cursor = Cursors.Default
    End Try
    Return RetVal
  End Function

  ''' <summary>
  ''' Builds the group box caption as "Channel " plus the port index string, adding " - " and the
  ''' description only when the description is not blank.
  ''' </summary>
  Private Sub SetChannelLabel(ByVal DevType As Integer)
    Dim sLbl As System.Text.StringBuilder
    Dim sVal As String

    Try
      sLbl = New System.Text.StringBuilder(100)
      sLbl.Append("Channel ")
      sLbl.Append(DEVINFO.GetPortIndexString(DevType, m_ChannelNum, -1))
      sVal = dbAccess.Channels_GetDesc(m_MacNum, m_ChannelNum)
      If Not String.IsNullOrWhiteSpace(sVal) Then
        sLbl.Append(" - ")
        sLbl.Append(sVal)
      End If
      Me.GroupBox1.Text = sLbl.ToString
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Chooses the Refresh image size according to the scaler's current setting.
  ''' </summary>
  Private Sub SetupButtonImages()
    Try
      If m_Scaler.UseLargeImages Then
        cmdRefresh.Image = My.Resources.UndoLarge
      Else
        cmdRefresh.Image = My.Resources.UndoSmall
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Clamps the value into the slider's range before assigning it, because TrackBar.Value throws
  ''' when given a value outside Minimum to Maximum. For example, on a -6 to 6 slider, -10 becomes
  ''' -6.
  ''' </summary>
  Private Sub SetVolumeValue(ByVal tbCtrl As TrackBar, ByVal VolValue As Integer)
    Try
      If tbCtrl Is Nothing = False Then
        If VolValue < tbCtrl.Minimum Then
          tbCtrl.Value = tbCtrl.Minimum
        ElseIf VolValue > tbCtrl.Maximum Then
          tbCtrl.Value = tbCtrl.Maximum
        Else
          tbCtrl.Value = VolValue
        End If
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Sub

  ''' <summary>
  ''' Formats the label with an explicit sign for positive values, so 3 shows "+3" while 0 and -3
  ''' show "0" and "-3". The label is bold in InitColor when the slider equals InitValue, and
  ''' regular in BaseColor otherwise.
  ''' </summary>
  Private Function UpdateSliderInfo(ByRef tbCtrl As TrackBar,
                                    ByRef lblVal As Label,
                                    ByVal InitValue As Integer) As Boolean
    Dim RetVal As Boolean
    Dim CurVal As Integer
    Dim lblFont As Font
    Dim oldFont As Font

    Try
      CurVal = CType(tbCtrl.Value, Integer)
      oldFont = lblVal.Font
      If CurVal > 0 Then
        lblVal.Text = "+" & CurVal
      Else
        lblVal.Text = CStr(CurVal)
      End If

      If CurVal = InitValue Then
        lblVal.ForeColor = InitColor
        ' A new Font is created on every call, and the one it replaces is released just below.
        lblFont = New Font(lblVal.Font, FontStyle.Bold)
        lblVal.Font = lblFont
      Else
        lblVal.ForeColor = BaseColor
        lblFont = New Font(lblVal.Font, FontStyle.Regular)
        lblVal.Font = lblFont
      End If
      ' The replaced font is released unless it is the one inherited from the parent.
      If lblVal.Parent IsNot Nothing AndAlso oldFont IsNot lblVal.Parent.Font Then oldFont.Dispose()
      ' Refresh is enabled on every call, including when a slider returns to its loaded value.
      cmdRefresh.Enabled = True

      RetVal = True
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      RetVal = False
    End Try
    Return RetVal
  End Function

End Class
