' Edits the InformaCast sign display settings (font, color and priority coloring) of the one
' device named by MacNum. On load, the font and priority lists are filled first. LoadData then
' reads the device's box record and feature set to decide which options the device supports and
' which colors it offers, and loads the stored settings or defaults into the controls.
' m_IgnoreClicks stops programmatic changes from counting as edits, and m_InfoChanged records real
' edits. OK saves in one database transaction only when something changed, then closes the form;
' Defaults only redisplays default values.
Option Explicit On
Option Strict On

Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Friend Class frmICSigns

    Private Sub frmICSigns_Load(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Selecting items fires the change handlers, so clicks are ignored while loading. The
            ' Finally block clears m_InfoChanged so that loading alone never counts as an edit,
            ' and it re-enables clicks even if loading throws.
            m_IgnoreClicks = True
            Me.Icon = My.Resources.Resources.BoxGray

            ' This order matters because the font and priority lists must exist before
            ' LoadSettings selects stored values in them. The color list is filled inside LoadData
            ' because its entries depend on the device's features.
            InitControls()
            LoadData()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_InfoChanged = False
            m_IgnoreClicks = False
        End Try
    End Sub

    Private m_MacNum As String
    ''' <summary>
    ''' Every database read and write in this form is keyed on this value, so it must be set before
    ''' the form loads.
    ''' </summary>
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal value As String)
            m_MacNum = value
        End Set
    End Property

    Private Sub cmdCancel_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdDefaults_Click(ByVal sender As System.Object, _
                                  ByVal e As System.EventArgs) Handles cmdDefaults.Click
        Try
            ' Passing Nothing makes LoadSettings build a default record, so nothing is written
            ' here. Clicks are not ignored at this point, so any control whose value changes marks
            ' the form as edited, and OK will then save the defaults.
            LoadSettings(Nothing)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim MsgShown As Boolean

        Try
            ' The generic message appears only when SaveData reports it has not shown one itself.
            ' On failure the form stays open so the user can retry or cancel.
            If SaveData(MsgShown) Then
                Me.Close()

            ElseIf Not MsgShown Then
                MsgBox("The InformaCast sign settings could not be saved.", _
                       MsgBoxStyle.Exclamation, _
                       "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub chkUsePriority_CheckedChanged(ByVal sender As System.Object, _
                                              ByVal e As System.EventArgs) Handles chkUsePriority.CheckedChanged
        Try
            ' The checkbox both marks an edit and enables or disables the priority level controls.
            If Not m_IgnoreClicks Then
                m_InfoChanged = True
                SetupForPriority()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub CtrlValueChanged(ByVal sender As System.Object,
                                 ByVal e As System.EventArgs) Handles cboColor.SelectedIndexChanged,
                                                                      cboFont.SelectedIndexChanged,
                                                                      cboPriority.SelectedIndexChanged
        ' One handler serves all three combo boxes and only records that an edit happened.
        Try
            If Not m_IgnoreClicks Then
                m_InfoChanged = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' LoadData sets these capability flags from the device's features. They decide which controls
    ''' AdjustControlLayout shows, which fields LoadSettings fills and which fields SaveData writes.
    ''' They stay False when the device lookup fails.
    ''' </summary>
    Private m_AllowNtpOnly As Boolean
    Private m_AllowFontInfo As Boolean
    Private m_AllowPriority As Boolean
    Private Function AdjustControlLayout() As Boolean
        Try
            AdjustControlLayout = True

            ' Controls for unsupported features are hidden, not removed, so the other methods can
            ' still touch them safely.
            lblFont.Visible = m_AllowFontInfo
            cboFont.Visible = m_AllowFontInfo

            lblColor.Visible = m_AllowFontInfo
            cboColor.Visible = m_AllowFontInfo

            chkUsePriority.Visible = m_AllowPriority
            lblPriority.Visible = m_AllowPriority
            cboPriority.Visible = m_AllowPriority

            ' When only priority is supported, the priority controls move up into the rows of the
            ' hidden font and color controls so no gap is left.
            If m_AllowPriority And Not m_AllowFontInfo Then
                chkUsePriority.Top = lblFont.Top
                lblPriority.Top = lblColor.Top
                cboPriority.Top = cboColor.Top
            End If

        Catch ex As Exception
            AdjustControlLayout = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function
    ''' <summary>
    ''' Adds one entry for each SignColors member whose numeric value is in AvailColors, in enum
    ''' order, and each entry holds the value and the enum name. Red is preselected when present;
    ''' otherwise index 0 is used. A Nothing or empty set leaves the list empty and still returns
    ''' True.
    ''' </summary>
    Private Function FillColorList(ByVal AvailColors As HashSet(Of Integer)) As Boolean
        Dim iNormalScale As Integer
        Dim ColorVals As Array
        Dim ColorName As String
        Dim res As Integer

        Try
            FillColorList = True

            iNormalScale = 0

            cboColor.BeginUpdate()
            cboColor.Items.Clear()

            If AvailColors IsNot Nothing AndAlso
            AvailColors.Count > 0 Then
                ColorVals = System.Enum.GetValues(GetType(DeviceEnums.SignColors))
                If ColorVals.Length = 0 Then
                    FillColorList = False

                Else
                    For Each ColorVal As DeviceEnums.SignColors In ColorVals
                        If AvailColors.Contains(ColorVal) Then
                            ColorName = System.Enum.GetName(GetType(DeviceEnums.SignColors), ColorVal)
                            If Not String.IsNullOrWhiteSpace(ColorName) Then
                                res = cboColor.Items.Add(New clsItemForList(ColorVal, ColorName))

                                If ColorVal = DeviceEnums.SignColors.Red Then
                                    iNormalScale = res
                                End If
                            End If
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            FillColorList = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' EndUpdate sits in Finally so it always pairs with BeginUpdate, even after an
            ' exception.
            cboColor.EndUpdate()
            If cboColor.Items.Count > 0 Then
                cboColor.SelectedIndex = iNormalScale
            End If
        End Try
    End Function

    Private Function FillFontList() As Boolean
        Try
            FillFontList = True

            cboFont.BeginUpdate()
            cboFont.Items.Clear()

            ' The font values are fixed at 1 and 2, not taken from the device. LoadSettings and
            ' SaveData match stored ICFont values against these numbers.
            cboFont.Items.Add(New clsItemForList(1, "Medium"))
            cboFont.Items.Add(New clsItemForList(2, "Large"))

        Catch ex As Exception
            FillFontList = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboFont.EndUpdate()
            If cboFont.Items.Count > 0 Then
                ' Medium (value 1) is the preferred default, and index 0 is the fallback if
                ' matching fails.
                If Not SelectComboByValue(cboFont, 1) Then
                    cboFont.SelectedIndex = 0
                End If
            End If
        End Try
    End Function

    Private Function FillPriorityList() As Boolean
        Dim i As Integer
        Dim iDefault As Integer
        Dim res As Integer

        Try
            FillPriorityList = True

            iDefault = 0

            cboPriority.BeginUpdate()
            cboPriority.Items.Clear()

            ' Items are plain integers, not clsItemForList, so LoadSettings uses SelectComboValue
            ' on them and SaveData parses them back with CInt. For example, i = 50 is added at
            ' index 49, so 49 becomes the default selection.
            For i = 1 To 100
                res = cboPriority.Items.Add(i)

                If i = 50 Then
                    iDefault = res
                End If
            Next

        Catch ex As Exception
            FillPriorityList = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboPriority.EndUpdate()
            If cboPriority.Items.Count > 0 Then
                cboPriority.SelectedIndex = iDefault
            End If
        End Try
    End Function

    Private Function InitControls() As Boolean
        Try
            InitControls = True

            If Not FillFontList() Then
                InitControls = False
            End If

            If Not FillPriorityList() Then
                InitControls = False
            End If

        Catch ex As Exception
            InitControls = False
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Any failed step sets the result to False but does not stop later steps, so the form still
    ''' shows whatever could be loaded.
    ''' </summary>
    Private Function LoadData() As Boolean
        Dim DevTypeId As Integer
        Dim DevVersion As Version
        Dim ICRec As dbICMain = Nothing
        Dim FeatRec As FeatureSet = Nothing
        Dim FeatList As dbBox = Nothing
        Dim FeatSet As List(Of DeviceEnums.FeatureTypes)
        Dim ColorValues As HashSet(Of Integer) = Nothing

        Try
            LoadData = True

            m_AllowNtpOnly = False
            m_AllowFontInfo = False
            m_AllowPriority = False

            Me.Cursor = Cursors.WaitCursor

            ' get the device type (and version)
            If Not dbAccess.Boxes_GetItem(FeatList, m_MacNum) Then
                LoadData = False

            Else
                ' Only the feature types of the InformaCast and SignDisplay groups are loaded for
                ' this device. Each capability check below is made against this set and the device
                ' version.
                FeatSet = DeviceInfo.GetFeatureTypesForGroups(New List(Of DeviceEnums.FeatureGroups) From {DeviceEnums.FeatureGroups.InformaCast,
                                                                                                            DeviceEnums.FeatureGroups.SignDisplay})

                If Not dbAccess.Features_GetDeviceSet(FeatRec, m_MacNum, FeatSet, False) Then
                    LoadData = False

                Else
                    DevTypeId = FeatList.DevType
                    DevVersion = FeatList.GetVersion()

                    ' Sign types are all called InformaCast-Sign regardless of manufacture.
                    ' Only the Avaya sign didn't support SNTP and only worked with NTP.
                    ' We now include all sign types, although not all send back time and temp
                    ' to the VIP tool.
                    m_AllowNtpOnly = DEVINFO(DevTypeId).IC_NtpOnly.HasFeature(FeatRec, DevVersion)
                    m_AllowFontInfo = DEVINFO(DevTypeId).Allow_IC_SignFontColor(FeatRec, DevVersion)
                    m_AllowPriority = DEVINFO(DevTypeId).Allow_IC_ColorPriority(FeatRec, DevVersion)

                    ' The colors offered come from the values of the device's Sign_ClockColor
                    ' feature.
                    ColorValues = FeatRec.GetFeatStringValues(DeviceEnums.FeatureTypes.Sign_ClockColor)
                    If Not FillColorList(ColorValues) Then
                        LoadData = False
                    End If
                End If
            End If

            ' This read is attempted even when the feature lookup failed. A missing or unreadable
            ' record becomes Nothing, so LoadSettings falls back to defaults.
            If Not dbAccess.ICMain_GetItem(m_MacNum, ICRec) Then
                LoadData = False
                ICRec = Nothing
            End If

            If Not LoadSettings(ICRec) Then
                LoadData = False
            End If

        Catch ex As Exception
            LoadData = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' Layout is adjusted in Finally so that controls for unsupported features are hidden
            ' even after a failure.
            AdjustControlLayout()
            Me.Cursor = Cursors.Default
        End Try

    End Function

    ''' <summary>
    ''' Only the fields for supported features are pushed into the controls. The function returns
    ''' False when a stored value is not in its list, for example a color the device no longer
    ''' offers, and the previous selection then remains.
    ''' </summary>
    Private Function LoadSettings(ByVal ICRec As dbICMain) As Boolean

        Try
            LoadSettings = True

            If ICRec Is Nothing Then
                ICRec = New dbICMain
                ' Default values depend on whether the device is NTP-only.
                InitDefaults(ICRec, m_AllowNtpOnly)
                ICRec.MacNum = m_MacNum
            End If

            If m_AllowPriority Then
                chkUsePriority.Checked = ICRec.UsePriorityColor
                If Not SelectComboValue(cboPriority, ICRec.HighPriorityLevel) Then
                    LoadSettings = False
                End If
            End If

            If m_AllowFontInfo Then
                If Not SelectComboByValue(cboFont, ICRec.ICFont) Then
                    LoadSettings = False
                End If

                If Not SelectComboByValue(cboColor, ICRec.ICColor) Then
                    LoadSettings = False
                End If
            End If

        Catch ex As Exception
            LoadSettings = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' SetupForPriority runs in Finally so the enabled state of the level controls always
            ' matches the checkbox, whatever loaded.
            SetupForPriority()
        End Try

    End Function

    Private m_InfoChanged As Boolean
    Private m_IgnoreClicks As Boolean
    ''' <summary>
    ''' Returns True when there was nothing to save or when the commit succeeded. An empty MacNum
    ''' returns False without touching the database.
    ''' </summary>
    Private Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim Result As Boolean
        Dim DBError As String = ""
        Dim Changed As Boolean
        Dim UpdateRequired As Boolean
        Dim CanCommit As Boolean
        Dim ICRec As dbICMain = Nothing

        Try
            CanCommit = True
            Result = False
            MsgShown = False
            UpdateRequired = False

            Me.Cursor = Cursors.WaitCursor

            If Not m_InfoChanged Then
                Result = True

            ElseIf Not String.IsNullOrWhiteSpace(m_MacNum) Then
                ' build the rec that holds the user settings
                ICRec = New dbICMain
                InitDefaults(ICRec, m_AllowNtpOnly)

                ICRec.MacNum = m_MacNum

                If m_AllowPriority Then
                    ' save colors based on priority
                    ICRec.UsePriorityColor = chkUsePriority.Checked
                    If cboPriority.SelectedItem IsNot Nothing Then
                        ICRec.HighPriorityLevel = CInt(cboPriority.SelectedItem.ToString)
                    End If
                End If

                If m_AllowFontInfo Then
                    ' save Font & Color settings if device supports it
                    If cboFont.SelectedItem IsNot Nothing Then
                        ICRec.ICFont = (CType(cboFont.SelectedItem, clsItemForList).ItemVal)
                    End If

                    If cboColor.SelectedItem IsNot Nothing Then
                        ICRec.ICColor = CType(cboColor.SelectedItem, clsItemForList).ItemVal
                    End If
                End If

                ' All writes share one transaction. Once any step fails, CanCommit becomes False,
                ' the later steps are skipped and the work is rolled back.
                If CanCommit Then
                    If Not dbAccess.Transaction_Begin(DBError) Then
                        CanCommit = False
                    Else
                        If CanCommit And m_AllowFontInfo Then
                            ' Changed reports whether the stored row actually differed. The device
                            ' is flagged for update only if at least one write changed something.
                            If Not dbAccess.ICMain_UpdateSignFontColor(ICRec, Changed) Then
                                CanCommit = False
                            Else
                                If Changed Then
                                    UpdateRequired = True
                                End If
                            End If
                        End If

                        If CanCommit And m_AllowPriority Then
                            If Not dbAccess.ICMain_UpdateSignPriority(ICRec, Changed) Then
                                CanCommit = False
                            Else
                                If Changed Then
                                    UpdateRequired = True
                                End If
                            End If
                        End If

                        If CanCommit And UpdateRequired Then
                            ' Marking the device as needing an update happens inside the same
                            ' transaction, so it commits or rolls back together with the settings.
                            If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
                                CanCommit = False
                            End If
                        End If

                        If Not CanCommit Then
                            dbAccess.Transaction_Rollback()
                        Else
                            If Not dbAccess.Transaction_Commit() Then
                                CanCommit = False
                            Else
                                ' SaveData() succeeded.
                                Result = True

                                ' The main form's status is refreshed only after a successful
                                ' commit, so it never shows an update that was rolled back.
                                If UpdateRequired Then
                                    ' we need to update the main form's status
                                    frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            CanCommit = False
            ' An exception at any point rolls back whatever part of the transaction was started.
            dbAccess.Transaction_Rollback(DBError)
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

        Return Result
    End Function

    Private Sub SetupForPriority()
        Try
            Dim Enable As Boolean

            ' The level controls follow the checkbox's state whether or not they are visible.
            Enable = Me.chkUsePriority.Checked
            Me.lblPriority.Enabled = Enable
            Me.cboPriority.Enabled = Enable

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
