' Lets the user view and edit one device's web-interface settings, keyed by the MAC string in
' MacNum, which must be set before the form loads. Load sets m_IgnoreClicks while it fills the
' controls, so that filling them does not count as an edit. It also reads the device's features to
' set the HTTPS, device-certificate and IC flags, which decide what is shown and whether HTTP-only
' may be chosen. User edits raise m_InfoChanged, and OK calls SaveData, which checks the password
' and writes only the values that differ from the database, all inside one transaction. The
' certificate button opens a managed-files dialog and rebuilds the certificate list afterwards;
' the refresh needs it reports are held in two flags and applied to the main form when this form
' closes.
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

''' <summary>
''' MacNum must be assigned before ShowDialog, because the Load handler and every database call key
''' on m_MacNum.
''' </summary>
Friend Class frmWebInterface

#Region "Private Members"

    ' Basic Info
    Private m_MacNum As String

    ' State
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' m_IgnoreClicks is True only while Load fills the controls, so their change events are
    ''' skipped; m_InfoChanged is the flag those events raise and that SaveData checks before
    ''' writing anything.
    ''' </summary>
    Private m_IgnoreClicks As Boolean

    ' Features
    Private m_HasHttps As Boolean
    ''' <summary>
    ''' Computed only when m_HasHttps is True, so a True value here implies HTTPS support as well.
    ''' </summary>
    Private m_HasDevCert As Boolean
    ''' <summary>
    ''' When True, HTTPS-only is forced off both in the checkbox state and in the value SaveData
    ''' writes.
    ''' </summary>
    Private m_ICEnabled As Boolean

    ''' <summary>
    ''' Set only from the certificate dialog's results and read in FormClosed, where a full refresh
    ''' takes precedence over a current-item refresh.
    ''' </summary>
    Private m_MainFullRefresh As Boolean = False
    Private m_MainCurrRefresh As Boolean = False

    ' Scaler
    Private m_Scaler As New GuiScaler()

#End Region

#Region "Events"

    ''' <summary>
    ''' The base scaling runs first; the scaler then takes the new factor so that SetupButtonImages
    ''' picks the large or small certificate image for it.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try

            ' Adjust Scaler and Handle Changes
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Order matters: clicks are ignored before any control is touched, and InitializeControls sets
    ''' the timeout limits before LoadData writes the stored duration.
    ''' </summary>
    Private Sub frmWebInterface_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim IsOK As Boolean
        Try

            ' Setup Form
            m_IgnoreClicks = True
            Me.Icon = My.Resources.BoxGray
            InitializeControls()

            ' Fill in Values
            IsOK = LoadData()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Cleared in Finally so that an untouched form, even one whose load failed, makes
            ' SaveData write nothing.
            m_InfoChanged = False
            m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' Refresh work is deferred to close, so several certificate dialog sessions cause only one
    ''' main-form refresh.
    ''' </summary>
    Private Sub frmWebInterface_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try

            ' Check if Refresh is Required
            If m_MainFullRefresh Then
                ' A full refresh passes the wider set of flags; the ElseIf below only runs when no
                ' full refresh was requested.
                frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
            ElseIf m_MainCurrRefresh Then
                frmMaine.DefInstance.RefreshDisplay(False, False, False, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Privates"

    ''' <summary>
    ''' Must be set by the caller before the form is shown; the form never changes it itself.
    ''' </summary>
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(value As String)
            m_MacNum = value
        End Set
    End Property

    ' Button Handling
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim ActionOK As Boolean
        Try
            ActionOK = True

            ' Close Form
            If ActionOK Then Me.Close()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The form stays open when saving fails, so the user can correct input. The generic message
    ''' appears only if SaveData has not already explained the failure.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim ActionOK As Boolean
        Dim AlreadyShownMsg As Boolean
        Try

            ' Save Settings
            ActionOK = SaveData(AlreadyShownMsg)
            If ActionOK Then
                ' Close Form
                Me.Close()
            Else
                If Not AlreadyShownMsg Then MsgBox("The Web Interface settings could not be saved at this time.", vbOKOnly Or vbExclamation, "Data Error")
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The guards run in order: sample device, box lookup, verification, then pending replacement.
    ''' The first one that fails shows its message and stops. These match the conditions LoadData
    ''' uses to enable cmdCert.
    ''' </summary>
    Private Sub cmdCert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCert.Click
        Dim Caption As String
        Dim ActiveCert As String
        Dim HasRefresh As Boolean
        Dim TempBox As dbBox = Nothing
        Try

            ' Verification Check
            Caption = "Certificates Not Available"
            If DeviceInfo.IsSampleDevice(m_MacNum) Then
                MsgBox("Certificates are not available for sample devices.", vbOKOnly Or vbExclamation, Caption)
                Exit Sub
            ElseIf Not dbAccess.Boxes_GetItem(TempBox, m_MacNum) Then
                MsgBox("Certificates cannot be managed at this time.", vbOKOnly Or vbExclamation, Caption)
                Exit Sub
            ElseIf Not TempBox.WasVerified Then
                MsgBox("Verification is required to manage certificates.", vbOKOnly Or vbExclamation, Caption)
                Exit Sub
            ElseIf TempBox.WasReplaced Then
                MsgBox("Certificates cannot be managed while a replacement is pending on this device.", vbOKOnly Or vbExclamation, Caption)
                Exit Sub
            End If

            ' Show Managed File Dialog
            With New frmManagedFiles()
                .Text = "Certificates"
                .MacNum = m_MacNum
                ' The dialog is told to skip its own main refresh and reset prompt; its
                ' MainFullRefresh and MainCurrRefresh results are read below and deferred to this
                ' form's close.
                .SkipMainRefresh = True
                .SkipResetPrompt = True
                .DevCertType = DeviceEnums.DevCertTypes.HTTPS
                .DisplayIcon = My.Resources.CertificateIcon
                .AddAllowedType(DeviceEnums.ManagedFileTypes.DevCert)
                .ShowDialog()
                If .MainFullRefresh Then
                    m_MainFullRefresh = True
                    HasRefresh = True
                End If
                If .MainCurrRefresh Then
                    m_MainCurrRefresh = True
                    HasRefresh = True
                End If
                ' Disposed only after its refresh properties have been read.
                .Dispose()

                ' Refresh
                If HasRefresh Then
                    ' The active certificate is re-read from the database, not from cboCert.
                    ' SetupCertList then keeps the user's current selection if that file is still
                    ' listed.
                    ActiveCert = dbAccess.WebInterface_GetHttpsCert(m_MacNum)
                    SetupCertList(ActiveCert)
                End If
            End With

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' A certificate change marks the form dirty and recolours the label, since the new item may be
    ''' a "Not Detected" entry.
    ''' </summary>
    Private Sub cboCert_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCert.SelectedIndexChanged
        Try
            If Not m_IgnoreClicks Then
                m_InfoChanged = True
                SetupCertLabel()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Toggling Enable switches both settings panels on or off immediately.
    ''' </summary>
    Private Sub chkEnable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnable.CheckedChanged
        Try
            If Not m_IgnoreClicks Then
                m_InfoChanged = True
                SetupForEnabled()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Toggling the HTTPS flag refreshes the certificate panel and the HTTP-only checkbox rules.
    ''' </summary>
    Private Sub chkHttpsFlag_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHttpsFlag.CheckedChanged
        Try
            If Not m_IgnoreClicks Then
                m_InfoChanged = True
                SetupForHttpsFlag()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Shared handler for the fields that need no extra UI update; it only marks the form dirty.
    ''' </summary>
    Private Sub FieldChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dpTimeout.DurationChanged, txtPassword1.TextChanged, txtPassword2.TextChanged, chkHttpsOnly.CheckedChanged
        Try
            If Not m_IgnoreClicks Then
                m_InfoChanged = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' Setup
    Private Sub InitializeControls()
        Try
            ' 19 matches the upper length limit that SaveData enforces on a new password.
            txtPassword1.MaxLength = 19
            txtPassword2.MaxLength = 19
            ' 600 is only a starting value; LoadData replaces it with the stored login duration,
            ' and the picker is limited to 60 through 3600.
            dpTimeout.Duration = 600
            dpTimeout.MinValue = 60
            dpTimeout.MaxValue = 3600
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Returns False if any database read fails, but the Finally block still sets up the panels and
    ''' certificate list, so the form stays usable in a consistent state.
    ''' </summary>
    Private Function LoadData() As Boolean
        Dim ReturnVal As Boolean
        Dim DevType As Integer
        Dim Version As Version
        Dim ActiveCert As String = String.Empty
        Dim CurrFeatures As FeatureSet = Nothing
        Dim FeatureList As List(Of DeviceEnums.FeatureTypes)
        Dim WebItem As dbBox = Nothing
        Dim IFaceItem As dbWebInterface = Nothing
        Try
            ReturnVal = True

            ' Setup Features
            m_HasHttps = False
            m_HasDevCert = False
            m_ICEnabled = False
            ' All feature flags and the certificate button are reset first, so a failed lookup
            ' leaves the HTTPS and certificate panels hidden.
            cmdCert.Enabled = False
            If Not dbAccess.Boxes_GetItem(WebItem, m_MacNum) Then
                ReturnVal = False
            Else
                DevType = WebItem.DevType
                Version = WebItem.GetVersion
                ' Only the web interface, device certificate and IC feature groups are queried,
                ' because those are the only features this form uses.
                FeatureList = DeviceInfo.GetFeatureTypesForGroups(New List(Of DeviceEnums.FeatureGroups) From {DeviceEnums.FeatureGroups.WebInterface, DeviceEnums.FeatureGroups.DevCert, DeviceEnums.FeatureGroups.InformaCast})
                If Not dbAccess.Features_GetDeviceSet(CurrFeatures, m_MacNum, FeatureList, False) Then
                    ReturnVal = False
                Else

                    ' Set the Flags
                    m_HasHttps = DEVINFO(DevType).Web_Https.HasFeature(CurrFeatures, Version)
                    If m_HasHttps Then
                        m_HasDevCert = DEVINFO(DevType).DevCert_Main.HasFeature(CurrFeatures, Version)
                        ' The button needs certificate support, a real device, a completed
                        ' verification and no pending replacement; for example, a verified box
                        ' with WasReplaced True keeps it disabled.
                        If m_HasDevCert AndAlso Not DeviceInfo.IsSampleDevice(m_MacNum) AndAlso (WebItem.WasVerified And Not WebItem.WasReplaced) Then cmdCert.Enabled = True
                    End If

                    ' Has InformaCast
                    If DEVINFO(DevType).IC_Main.HasFeature(CurrFeatures, Version) Then
                        ' IC being enabled is read only when the device supports the IC feature;
                        ' otherwise m_ICEnabled stays False.
                        m_ICEnabled = dbAccess.ICMain_GetICEnabled(m_MacNum)
                    End If
                End If
            End If

            ' Load Settings
            If Not dbAccess.WebInterface_GetItem(m_MacNum, IFaceItem) Then
                ReturnVal = False
            Else
                chkEnable.Checked = IFaceItem.WebEnabled
                dpTimeout.Duration = IFaceItem.WebLoginDur
                ' The stored HttpsOnly value is ignored while IC is enabled; for example, stored
                ' True with m_ICEnabled True loads an unchecked box.
                chkHttpsOnly.Checked = Not m_ICEnabled AndAlso IFaceItem.HttpsOnly
                chkHttpsFlag.Checked = IFaceItem.HttpsFlag
                ' Without certificate support ActiveCert stays empty, so the list holds only the
                ' factory default entry.
                If m_HasDevCert Then
                    ActiveCert = IFaceItem.HttpsCert
                End If
            End If

        Catch ex As Exception
            ReturnVal = False
            Trace.WriteLine(ex.ToString)
        Finally

            ' Secondary Control Setup
            SetupMainForFeatures()
            SetupForEnabled()
            SetupForHttpsFlag()

            ' Certificate Setup
            SetupCertList(ActiveCert)
        End Try
        Return ReturnVal
    End Function
    ''' <summary>
    ''' Returns True without writing if nothing was edited. MsgShown tells cmdOK_Click whether the
    ''' user has already seen an explanation of a failure.
    ''' </summary>
    Private Function SaveData(ByRef MsgShown As Boolean) As Boolean

        Dim ReturnVal As Boolean
        Dim ErrPath As String = ""
        Dim NewPass1 As String
        Dim NewPass2 As String
        Dim NewWebEnabled As Boolean
        Dim NewTimeout As Integer
        Dim NewPassHash As String
        Dim NewHttpsFlag As Boolean
        Dim NewHttpsOnly As Boolean
        Dim NewDevCert As String
        Dim CurrSettings As dbWebInterface = Nothing
        Dim DoRefresh As Boolean
        Dim DoOption As Boolean
        Try
            ReturnVal = True
            MsgShown = False

            ' Check for Changes
            If m_InfoChanged Then

                ' Get New Values
                NewWebEnabled = chkEnable.Checked
                NewTimeout = dpTimeout.Duration
                NewPassHash = String.Empty
                NewPass1 = txtPassword1.Text
                NewPass2 = txtPassword2.Text
                NewHttpsFlag = chkHttpsFlag.Checked
                ' HTTP-only can be saved as True only when the HTTPS flag is on and IC is off; any
                ' other combination saves False, whatever the checkbox shows.
                If NewHttpsFlag And Not m_ICEnabled Then
                    NewHttpsOnly = chkHttpsOnly.Checked
                Else
                    NewHttpsOnly = False
                End If

                ' Safety Checks
                If NewWebEnabled AndAlso (NewPass1.Length > 0 Or NewPass2.Length > 0) Then
                    If StrComp(NewPass1, NewPass2, CompareMethod.Binary) <> 0 Then
                        ReturnVal = False
                        MsgShown = True
                        MsgBox("The passwords that were entered do not match.", vbOKOnly Or vbExclamation, "Invalid Password")
                    ElseIf NewPass1.Length < 4 Or NewPass1.Length > 19 Then
                        ReturnVal = False
                        MsgShown = True
                        MsgBox(String.Format("The new password must contain {0}-{1} characters.", 4, 19), vbOKOnly Or vbExclamation, "Invalid Password")
                    Else
                        NewPassHash = DataHelper.BuildWebPassHash(NewPass1)
                        ' A blank hash means hashing failed. Yes continues with an empty hash,
                        ' which later skips the password write; No aborts the save with MsgShown
                        ' set.
                        If String.IsNullOrWhiteSpace(NewPassHash) Then
                            If MsgBox("The password cannot be changed at this time.  Continue to save the other settings?", vbYesNo Or vbCritical, "Password Error") = vbYes Then
                                NewPassHash = String.Empty
                            Else
                                ReturnVal = False
                                MsgShown = True
                            End If
                        End If
                    End If
                End If

                ' Get Current Values
                If ReturnVal AndAlso Not dbAccess.WebInterface_GetItem(m_MacNum, CurrSettings) Then
                    ReturnVal = False
                    MsgShown = True
                    MsgBox("Unable to obtain current settings.  Save cannot continue.", vbOKOnly Or vbExclamation, "Data Error")
                End If

                ' Save Settings
                If ReturnVal Then

                    ' Begin Transaction and Save Changes
                    Cursor = Cursors.WaitCursor
                    ' Each write below first checks ReturnVal, so the first failing write skips
                    ' the rest and the transaction is rolled back.
                    If Not dbAccess.Transaction_Begin(ErrPath) Then
                        ReturnVal = False
                    Else

                        ' Enabled
                        If ReturnVal AndAlso NewWebEnabled <> CurrSettings.WebEnabled Then
                            If dbAccess.WebInterface_SetEnabled(m_MacNum, NewWebEnabled) Then
                                DoRefresh = True
                            Else
                                ReturnVal = False
                            End If
                        End If

                        ' Timeout
                        If ReturnVal AndAlso NewTimeout <> CurrSettings.WebLoginDur Then
                            If dbAccess.WebInterface_SetLoginDur(m_MacNum, NewTimeout) Then
                                DoRefresh = True
                            Else
                                ReturnVal = False
                            End If
                        End If

                        ' PassHash
                        If ReturnVal And NewWebEnabled AndAlso Not String.IsNullOrWhiteSpace(NewPassHash) AndAlso StrComp(NewPassHash, CurrSettings.WebPassHash, CompareMethod.Binary) <> 0 Then
                            If dbAccess.WebInterface_SetPassHash(m_MacNum, NewPassHash) Then
                                DoRefresh = True
                            Else
                                ReturnVal = False
                            End If
                        End If

                        ' HTTPS Settings
                        If ReturnVal And m_HasHttps Then
                            If NewHttpsFlag <> CurrSettings.HttpsFlag Or NewHttpsOnly <> CurrSettings.HttpsOnly Then
                                If Not dbAccess.WebInterface_SetHttpsVals(m_MacNum, NewHttpsFlag, NewHttpsOnly, DoOption) Then
                                    ReturnVal = False
                                ElseIf DoOption Then
                                    DoRefresh = True
                                End If
                            End If
                        End If

                        ' HTTPS Certificate
                        If ReturnVal And m_HasDevCert Then
                            ' ItemVal is the certificate file name, or empty for the factory
                            ' default entry. A "Not Detected" entry holds the active name, so
                            ' choosing it writes nothing.
                            If cboCert.SelectedItem IsNot Nothing Then
                                NewDevCert = DirectCast(cboCert.SelectedItem, clsItemForStrList).ItemVal
                                If StrComp(NewDevCert, CurrSettings.HttpsCert, CompareMethod.Binary) <> 0 Then
                                    If Not dbAccess.WebInterface_SetHttpsCert(m_MacNum, NewDevCert, DoOption) Then
                                        ReturnVal = False
                                    ElseIf DoOption Then
                                        DoRefresh = True
                                    End If
                                End If
                            End If
                        End If

                        ' Refresh
                        If ReturnVal Then
                            If DoRefresh Then
                                ' The update-required mark is written inside the same transaction,
                                ' so it rolls back together with the setting writes.
                                If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then ReturnVal = False
                            End If
                        End If

                        ' Rollback on any earlier failure; a failed commit also returns False, but
                        ' the main form is not updated.
                        If Not ReturnVal Then
                            dbAccess.Transaction_Rollback()

                        ElseIf Not dbAccess.Transaction_Commit() Then
                            ReturnVal = False

                        Else
                            ' The dirty flag is cleared and the main form is marked for update
                            ' only after a successful commit.
                            m_InfoChanged = False
                            If DoRefresh Then
                                frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                            End If

                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception rolls back using ErrPath, which Transaction_Begin filled in.
            ReturnVal = False
            dbAccess.Transaction_Rollback(ErrPath)
            Trace.WriteLine(ex.ToString)
        Finally
            ' Restored in Finally so the wait cursor never stays on after an exception.
            Cursor = Cursors.Default
        End Try
        Return ReturnVal
    End Function
    Private Sub SetupButtonImages()
        Try

            ' The choice follows the scaler's current factor, which ScaleControl updates before
            ' calling this method.
            If m_Scaler.UseLargeImages Then
                cmdCert.Image = My.Resources.CertificateLarge
            Else
                cmdCert.Image = My.Resources.CertificateSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' ItemTag is True only on "Not Detected" entries, so the label turns FAIL_COLOR when the
    ''' selected certificate is not among the managed files.
    ''' </summary>
    Private Sub SetupCertLabel()
        Dim IsChanged As Boolean
        Try

            If cboCert.SelectedItem IsNot Nothing AndAlso DirectCast(cboCert.SelectedItem, clsItemForStrList).ItemTag IsNot Nothing Then
                IsChanged = CBool(DirectCast(cboCert.SelectedItem, clsItemForStrList).ItemTag)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            lblCert.ForeColor = If(IsChanged, FAIL_COLOR, SystemColors.ControlText)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the certificate list. On the first fill, when the list was empty, it selects the
    ''' active certificate; on a refill it keeps the previous selection. Otherwise it falls back to
    ''' the factory default at index 0.
    ''' </summary>
    Private Function SetupCertList(ByVal ActiveCert As String) As Boolean
        Dim ReturnVal As Boolean
        Dim WasActiveAdded As Boolean
        Dim UseCount As Boolean
        Dim SelIndex As Integer
        Dim AddIndex As Integer
        Dim PrevSelected As String
        Dim CertItem As dbManagedFile
        Dim CertList As List(Of dbManagedFile) = Nothing
        Try
            ReturnVal = True
            SelIndex = 0

            ' Save Previous Item
            PrevSelected = String.Empty
            ' An empty list means this is the first fill, so UseCount makes the active certificate
            ' win over the (non-existent) previous selection.
            If cboCert.Items.Count = 0 Then
                UseCount = True
            ElseIf cboCert.SelectedItem IsNot Nothing Then
                PrevSelected = DirectCast(cboCert.SelectedItem, clsItemForStrList).ItemVal
            End If

            ' BeginUpdate and EndUpdate (in Finally) keep the combo from redrawing while it is
            ' being cleared and refilled.
            cboCert.BeginUpdate()

            ' Fill the List
            cboCert.Items.Clear()

            ' Add Factory Default
            cboCert.Items.Add(New clsItemForStrList(String.Empty, "--- Factory Default Certificate ---", False))

            ' Check for Certs
            If m_HasDevCert Then

                ' Get List and Fill
                If Not dbAccess.ManagedFiles_GetAll(m_MacNum, DeviceEnums.ManagedFileTypes.DevCert, CertList) Then
                    ReturnVal = False
                ElseIf CertList IsNot Nothing Then
                    For Each CertItem In CertList
                        ' Managed files with blank names are skipped, so they never become
                        ' selectable values.
                        If Not String.IsNullOrWhiteSpace(CertItem.FileName) Then
                            AddIndex = cboCert.Items.Add(New clsItemForStrList(CertItem.FileName, CertItem.FileName, False))
                            If Not String.IsNullOrWhiteSpace(PrevSelected) AndAlso StrComp(PrevSelected, CertItem.FileName, CompareMethod.Binary) = 0 Then
                                SelIndex = AddIndex
                            End If
                            ' WasActiveAdded records that the active certificate exists as a
                            ' managed file, so no "Not Detected" entry is needed for it.
                            If Not String.IsNullOrWhiteSpace(ActiveCert) AndAlso StrComp(ActiveCert, CertItem.FileName, CompareMethod.Binary) = 0 Then
                                WasActiveAdded = True
                                If UseCount Then
                                    SelIndex = AddIndex
                                End If
                            End If
                        End If
                    Next
                End If

                ' Add Missing Certificate Option
                If Not WasActiveAdded AndAlso Not String.IsNullOrWhiteSpace(ActiveCert) Then
                    Dim BuildText As String = String.Format("{0} - ( Not Detected )", ActiveCert)
                    AddIndex = cboCert.Items.Add(New clsItemForStrList(ActiveCert, BuildText, True))
                    If UseCount Then
                        SelIndex = AddIndex
                    ElseIf StrComp(ActiveCert, PrevSelected, CompareMethod.Binary) = 0 Then
                        SelIndex = AddIndex
                    End If
                End If
            End If

        Catch ex As Exception
            ReturnVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            cboCert.EndUpdate()
            ' The bounds check guards the selection even if an exception left the list shorter
            ' than SelIndex expects.
            If SelIndex >= 0 And SelIndex < cboCert.Items.Count Then
                cboCert.SelectedIndex = SelIndex
            End If
            ' The label is recoloured after the selection changes, since m_IgnoreClicks may have
            ' suppressed the change handler.
            SetupCertLabel()
        End Try
        Return ReturnVal
    End Function
    Private Sub SetupForEnabled()
        Try
            ' Both panels follow the Enable checkbox, so every other setting becomes read-only
            ' when the web interface is off.
            PanelSettings.Enabled = chkEnable.Checked
            PanelHttps.Enabled = chkEnable.Checked
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub SetupForHttpsFlag()
        Try
            Dim IsEnabled As Boolean = chkHttpsFlag.Checked
            PanelCert.Enabled = IsEnabled
            ' The checkbox is also unchecked when disabled, so the UI matches the rule SaveData
            ' applies to HTTP-only.
            If IsEnabled And Not m_ICEnabled Then
                chkHttpsOnly.Enabled = True
            Else
                chkHttpsOnly.Enabled = False
                chkHttpsOnly.Checked = False
            End If
            If m_ICEnabled Then
                ' The caption explains why HTTP-only is unavailable whenever IC is enabled.
                chkHttpsOnly.Text = "Disable HTTP - ( InformaCast requires HTTP )"
            Else
                chkHttpsOnly.Text = "Disable HTTP"
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub SetupMainForFeatures()
        Try
            ' Called from LoadData's Finally, so after a failed load both panels stay hidden
            ' because the flags were reset to False.
            PanelCert.Visible = m_HasDevCert
            PanelHttps.Visible = m_HasHttps
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

End Class
