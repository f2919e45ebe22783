' Handles the channel settings form's load sequence, its command buttons, card-to-card navigation,
' hunt group grid editing and the VOX info icon. Loading records the designer positions of several
' controls, resets every feature flag, then runs HideAllControls, InitBaseControls and
' LoadData(True, True) in that order. Most buttons that open a child dialog first call
' ApplyChanges(False) and stop if it returns False. They then check HaveValidChannel, pass
' m_MacNum and m_ChannelNum to the dialog, show it modally and dispose it. m_IgnoreClicks is the
' shared guard that keeps change handlers quiet while the code itself alters controls. Each event
' handler catches its own exceptions and writes them to Trace, so a failure never leaves the
' handler.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Imports Nortavio.Common
Imports IntegerExtension

Partial Friend Class frmChannels
	Inherits System.Windows.Forms.Form

    '==========================================================================================
    '   Channel Settings Form
    '==========================================================================================

    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        Try

            ' The base class scales the controls first, then m_Scaler records the new factor, and
            ' only then are the button images rebuilt, so SetupButtonImages runs after the factor
            ' has been updated.
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
            SetupButtonImages()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' A Shared method can only assign Shared fields, so the last mac, card and port are kept for
    ''' the class as a whole rather than per window and outlive any single instance of the form.
    ''' </summary>
    Public Shared Sub SetLastChannel(ByVal Mac As String, _
                                     ByVal Card As Integer, _
                                     ByVal Port As Integer)
        Try

            m_LastMacNum = Mac
            m_LastCardNum = Card
            m_LastPortNum = Port

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    '-- Form event to load this form --

    Private Sub frmChannels_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' Raised before any control is touched so that change events fired during loading are
            ' ignored. The Finally block lowers it again even when loading throws.
            m_IgnoreClicks = True
            SetChangedState(False)
            m_LastCode = ""
            m_LastDesc = ""
            m_HasVPH = False
            m_HideTB = False
            m_PageOnlyChannel = False
            m_AllowStealthMode = False
            m_UseHuntGroups = False
            m_AuxInputLimits = False
            m_HasCallerID = False
            m_HasSerialCards = False
            m_HasLinkedInput = False
            m_HasSupervise = False
            m_HasPrivacyTone = False
            m_HasPreAnnounce = False
            m_HasCallStatus = False
            m_HasAudioStatus = False
            m_HasAutoDestLookup = False
            m_UseAutoDestValues = False
            m_RefreshAutoDest = False
            m_VPHListsFilled = False
            m_ChannelMode = 0
            m_ConfigStyle = 0

            ' Designer-time positions and widths are captured here, before HideAllControls and
            ' LoadData get a chance to move or resize anything.
            m_CheckLeft1 = chkPreAnnounce.Left
            m_CheckLeft2 = chkRingbackTone.Left
            m_CheckLeft3 = chkSuperSpeaker.Left
            m_InitCmdTop = PanelButtons.Top
            m_InitCardTop = PanelCard.Top
            m_InitMainTop = PanelMain.Top
            m_InitCtrlTop = PanelControls.Top
            m_InitModeTop = PanelMode.Top
            m_InitFwdWidth = txtFwdNoAnswer.Width
            m_InitCodecWidth = cboCodecType.Width
            m_InitRingsLeft = cboNumRings.Left

            m_ShortVolWidth = tbRecVol.Width
            m_ShortVolValueLeft = lblRecValue.Left
            m_LongVolWidth = tbPageVol.Width
            m_LongVolValueLeft = lblPageValue.Left

            ' Controls are hidden first and base lists set up next, and only then is the channel
            ' data loaded into them.
            HideAllControls()
            InitBaseControls()
            LoadData(True, True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' m_MacNum identifies the device for every dialog opened below and for the defaults and VOX
    ''' actions.
    ''' </summary>
    Property MacNum() As String
        Get
            MacNum = m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

    Property InitCardNum() As Integer
        Get
            InitCardNum = m_InitCardNum
        End Get
        Set(ByVal value As Integer)
            m_InitCardNum = value
        End Set
    End Property

    Property InitPortNum() As Integer
        Get
            InitPortNum = m_InitPortNum
        End Get
        Set(ByVal value As Integer)
            m_InitPortNum = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the Shared value set by SetLastChannel. The card combo handler compares new selections
    ''' against this same field.
    ''' </summary>
    ReadOnly Property LastCardNum() As Integer
        Get
            LastCardNum = m_LastCardNum
        End Get
    End Property

    ReadOnly Property LastPortNum() As Integer
        Get
            LastPortNum = m_LastPortNum
        End Get
    End Property

    '-- Buttons at the bottom of the form --

    Private Sub cmdApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
                                   Handles cmdApply.Click
        Try

            ' Focus is moved off the current control before applying, so the apply runs only after
            ' the edited control has lost focus. Cancel does the same before reloading.
            ShiftFocusToCode()
            ApplyChanges(True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
                                    Handles cmdCancel.Click
        Try

            ShiftFocusToCode()
            ' Edits are discarded by reloading the channel through LoadData(False, False) instead
            ' of undoing each field.
            LoadData(False, False)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
                                  Handles cmdNext.Click
        Try
            Dim New_Index As Integer
            Dim Index As Integer
            Dim LastIndex As Integer

            ' Only the combo selection changes here. Setting SelectedIndex raises
            ' cboCardNum_SelectedIndexChanged, which does the actual switch and may refuse it. For
            ' example, with 4 cards and index 3 selected, LastIndex is 3 and nothing happens. With
            ' nothing selected (-1), the first card is chosen.
            Index = cboCardNum.SelectedIndex
            LastIndex = cboCardNum.Items.Count - 1
            If Index < LastIndex Then
                New_Index = Index + 1
                cboCardNum.SelectedIndex = New_Index
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdPrevious_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
                                      Handles cmdPrevious.Click
        Try
            Dim New_Index As Integer
            Dim Index As Integer
            Dim FirstIndex As Integer

            ' If nothing is selected (-1) or the first card is already selected (0), nothing
            ' changes.
            Index = cboCardNum.SelectedIndex
            FirstIndex = 0
            If Index > FirstIndex Then
                New_Index = Index - 1
                cboCardNum.SelectedIndex = New_Index
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    '-- Other command buttons on the form --

    Private Sub cmdCopy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
                                  Handles cmdCopy.Click
        Try
            Dim scForm As frmCopySettings

            ' Pending edits are applied first. If ApplyChanges(False) returns False, the dialog is
            ' never opened.
            If ApplyChanges(False) Then
                If Not HaveValidChannel() Then
                    MsgBox("Settings cannot be copied from the channel at this time.", MsgBoxStyle.Exclamation, "Data Error")
                Else
                    ' The wait cursor is restored in Finally, so every path resets it, including
                    ' an exception thrown from the dialog.
                    Cursor = Cursors.WaitCursor
                    scForm = New frmCopySettings
                    scForm.CopyType = frmCopySettings.CopyTypes.CopyChannel
                    scForm.MacNum = m_MacNum
                    scForm.ItemNum = m_ChannelNum
                    scForm.ShowDialog()
                    ' Forms shown with ShowDialog are not disposed when they close, so each dialog
                    ' is disposed explicitly after it returns.
                    scForm.Dispose()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdDefaults_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
                                      Handles cmdDefaults.Click
        Dim DevType As Integer
        Dim InputFunc As Integer
        Dim dbBox As dbBox = Nothing
        Dim dbInp As dbInput = Nothing
        Dim dbChn As dbChannel = Nothing
        Dim dbVPH As dbVoipPhone = Nothing
        Try

            ' Nothing is saved by this method itself. Fresh default records are built in memory
            ' and handed to LoadChannelValues with True as its first argument.
            If MsgBox("Restore all fields to the default values?", _
                      MsgBoxStyle.YesNo + MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton1, _
                      "Restore Defaults") = MsgBoxResult.Yes Then
                ' The box record supplies DevType. DevType selects the channel and phone defaults,
                ' and through DEVINFO(DevType).InputFuncDefault it also selects the input function
                ' used for the linked input's defaults.
                If Not dbAccess.Boxes_GetItem(dbBox, m_MacNum) Then
                    MsgBox("Defaults could not be loaded at this time.", MsgBoxStyle.Exclamation, "Data Error")
                Else
                    DevType = dbBox.DevType
                    InputFunc = DEVINFO(DevType).InputFuncDefault
                    dbChn = New dbChannel
                    InitDefaults(dbChn, DevType)
                    dbChn.MacNum = m_MacNum
                    dbChn.Channel = m_ChannelNum
                    ' The linked input and VoIP phone records are built only when the current
                    ' channel has those features. Otherwise they stay Nothing when passed to
                    ' LoadChannelValues.
                    If m_HasLinkedInput Then
                        dbInp = New dbInput
                        InitDefaults(dbInp, InputFunc)
                        dbInp.MacNum = m_MacNum
                        ' The linked input is addressed with BaseIndex 0 and the channel's own
                        ' number as its input number.
                        dbInp.BaseIndex = 0
                        dbInp.InputNum = m_ChannelNum
                    End If
                    If m_HasVPH Then
                        dbVPH = New dbVoipPhone
                        InitDefaults(dbVPH, DevType)
                        dbVPH.MacNum = m_MacNum
                    End If
                    LoadChannelValues(True, dbBox, dbChn, dbInp, dbVPH, Nothing)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdGroups_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
                                    Handles cmdGroups.Click
        Try
            Dim grpForm As frmGroupsBox

            If ApplyChanges(False) Then
                If Not HaveValidChannel() Then
                    MsgBox("Group Membership settings cannot be modified at this time.", MsgBoxStyle.Exclamation, "Data Error")
                Else
                    Cursor = Cursors.WaitCursor
                    grpForm = New frmGroupsBox
                    grpForm.TopLevel = True
                    grpForm.MacNum = m_MacNum
                    grpForm.SingleChannel = m_ChannelNum
                    grpForm.ShowSingle = True
                    grpForm.ShowDialog()
                    grpForm.Dispose()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdSamplePage_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
                                        Handles cmdSamplePage.Click
        Try
            Dim pgForm As frmSamplePage
            Dim dbBox As dbBox = Nothing
            Dim VerArray As HashSet(Of String)
            Dim IPAddr As String
            Dim DevType As Integer
            Dim Version As Version

            If ApplyChanges(False) Then
                ' Sample devices are rejected before any verification is attempted.
                If VoipDeviceInfo.DeviceInfo.IsSampleDevice(m_MacNum) Then
                    MsgBox("Pages cannot be made to a sample device.", MsgBoxStyle.Exclamation, "Paging Not Available")
                Else
                    VerArray = New HashSet(Of String)
                    VerArray.Add(m_MacNum)
                    ' Verification runs on a set holding just this device. Afterwards the box
                    ' record is read again, and the code proceeds only if that record exists and
                    ' is marked WasVerified.
                    If frmMaine.DefInstance.VerifyDevices(VerifyTypes.ChannelPaging, VerArray) Then
                        If Not dbAccess.Boxes_GetItem(dbBox, m_MacNum) Then
                            MsgBox("Sample paging cannot be performed at this time.", MsgBoxStyle.Exclamation, "Data Error")
                            Exit Sub
                        ElseIf Not dbBox.WasVerified Then
                            MsgBox("Verification is required to perform sample paging.", MsgBoxStyle.Exclamation, "Verification Required")
                            Exit Sub
                        End If
                        IPAddr = dbBox.IPAddr
                        DevType = dbBox.DevType
                        Version = dbBox.GetVersion()
                        ' Both an IP address and a valid channel are required before the feature
                        ' check.
                        If String.IsNullOrWhiteSpace(IPAddr) Or Not HaveValidChannel() Then
                            MsgBox("Sample paging cannot be performed at this time.", MsgBoxStyle.Exclamation, "Data Error")
                        ElseIf Not DEVINFO(DevType).ChannelPaging.HasFeature(Version) Then
                            MsgBox("This device does not support paging to channels.", MsgBoxStyle.Exclamation, "Paging Not Supported")
                        Else
                            Cursor = Cursors.WaitCursor
                            pgForm = New frmSamplePage
                            pgForm.ShowInTaskbar = False
                            pgForm.ForceScope = False
                            pgForm.UseGroupPriority = False
                            pgForm.AllowAutoGroup = True
                            pgForm.SingleAutoChannel = True
                            pgForm.SingleAutoMacNum = m_MacNum
                            ' The auto channel list is initialised before the single channel is
                            ' added. m_LastCode goes along with it and is reset to an empty string
                            ' on each load.
                            pgForm.InitAutoChannels()
                            pgForm.AddAutoChannel(m_MacNum, m_ChannelNum, IPAddr, m_LastCode)
                            pgForm.ShowDialog()
                            pgForm.Dispose()
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdStatusReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdStatusReport.Click
        Dim dbChn As dbChannel = Nothing
        Try
            Dim hlpForm As frmStatusReport

            If ApplyChanges(False) Then
                If Not HaveValidChannel() Then
                    MsgBox("Status settings cannot be modified for the channel at this time.", MsgBoxStyle.Exclamation, "Data Error")
                Else
                    Cursor = Cursors.WaitCursor
                    hlpForm = New frmStatusReport
                    hlpForm.MacNum = m_MacNum
                    hlpForm.ChannelNum = m_ChannelNum
                    hlpForm.ShowDialog()
                    ' Only when the dialog reports a change is the channel record read again to
                    ' refresh the status button. If the read fails, a default record for m_DevType
                    ' is built instead, so SetupStatusButton always receives a record. AnyChanged
                    ' is read before the form is disposed.
                    If hlpForm.AnyChanged Then
                        If Not dbAccess.Channels_GetItem(dbChn, m_MacNum, m_ChannelNum) Then
                            dbChn = New dbChannel
                            InitDefaults(dbChn, m_DevType)
                            dbChn.MacNum = m_MacNum
                            dbChn.Channel = m_ChannelNum
                        End If
                        SetupStatusButton(dbChn)
                    End If
                    hlpForm.Dispose()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdToneVolumes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdToneVolumes.Click
        Try
            Dim tvForm As frmToneOffsets

            If ApplyChanges(False) Then
                If Not HaveValidChannel() Then
                    MsgBox("Tone volumes cannot be modified for the channel at this time.", MsgBoxStyle.Exclamation, "Data Error")
                Else
                    Cursor = Cursors.WaitCursor
                    tvForm = New frmToneOffsets
                    tvForm.MacNum = m_MacNum
                    tvForm.ChannelNum = m_ChannelNum
                    tvForm.ShowDialog()
                    tvForm.Dispose()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdSecurity_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSecurity.Click
        Try
            Dim hlpForm As frmSecurityChannel

            If ApplyChanges(False) Then
                If Not HaveValidChannel() Then
                    MsgBox("Security settings cannot be modified for the channel at this time.", MsgBoxStyle.Exclamation, "Data Error")
                Else
                    Cursor = Cursors.WaitCursor
                    hlpForm = New frmSecurityChannel
                    hlpForm.MacNum = m_MacNum
                    hlpForm.ChannelNum = m_ChannelNum
                    hlpForm.ShowDialog()
                    hlpForm.Dispose()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdSuperSettings_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSuperSettings.Click
        Try
            Dim hlpForm As frmSupervision

            If ApplyChanges(False) Then
                If Not HaveValidChannel() Then
                    MsgBox("Supervision settings cannot be modified for the channel at this time.", MsgBoxStyle.Exclamation, "Data Error")
                Else
                    Cursor = Cursors.WaitCursor
                    hlpForm = New frmSupervision
                    hlpForm.MacNum = m_MacNum
                    hlpForm.ItemIndex = m_ChannelNum
                    ' Supervision is opened as the Input type, with the channel number as the item
                    ' index.
                    hlpForm.SuperType = SupervisionTypes.Input
                    hlpForm.ShowDialog()
                    hlpForm.Dispose()
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdVolume_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdVolume.Click
        Dim hlpForm As frmVolume
        Dim dbBox As dbBox = Nothing
        Dim VerArray As HashSet(Of String)
        Dim Valid As Boolean
        Dim DevType As Integer
        Dim Version As Version
        Dim AnyChanged As Boolean

        Try
            If ApplyChanges(False) Then
                If VoipDeviceInfo.DeviceInfo.IsSampleDevice(m_MacNum) Then
                    MsgBox("Real-time adjustments cannot be made on sample devices.", MsgBoxStyle.Exclamation, "Volumes Not Available")
                Else
                    VerArray = New HashSet(Of String)
                    VerArray.Add(m_MacNum)
                    If frmMaine.DefInstance.VerifyDevices(VerifyTypes.VolumeAdjustSelected, VerArray) Then
                        If Not dbAccess.Boxes_GetItem(dbBox, m_MacNum) Then
                            MsgBox("Volume adjustments cannot be made at this time.", MsgBoxStyle.Exclamation, "Data Error")
                            Exit Sub
                        ElseIf Not dbBox.WasVerified Then
                            MsgBox("Verification is required to perform real-time adjustments.", MsgBoxStyle.Exclamation, "Verification Required")
                            Exit Sub
                        ElseIf Not HaveValidChannel() Then
                            MsgBox("Volume adjustments cannot be made at this time.", MsgBoxStyle.Exclamation, "Data Error")
                            Exit Sub
                        End If
                        DevType = dbBox.DevType
                        Version = dbBox.GetVersion()
                        ' Both channel paging and real-time volume must be supported for this type
                        ' and version. Valid otherwise stays at its default of False.
                        If DEVINFO(DevType).ChannelPaging.HasFeature(Version) AndAlso _
                           DEVINFO(DevType).RealTimeVolume.HasFeature(Version) Then
                            Valid = True
                        End If
                        If Not Valid Then
                            MsgBox("This device does not support real-time adjustments.", MsgBoxStyle.Exclamation, "Volumes Not Supported")
                        Else
                            Cursor = Cursors.WaitCursor
                            hlpForm = New frmVolume
                            hlpForm.SingleMac = m_MacNum
                            hlpForm.SingleChannel = m_ChannelNum
                            hlpForm.ShowDialog()
                            ' The saved flag is read before Dispose. The main display is refreshed
                            ' only when the dialog actually saved something.
                            AnyChanged = hlpForm.AnyDataSaved
                            hlpForm.Dispose()
                            If AnyChanged Then frmMaine.DefInstance.RefreshDisplay(False, False, False, True)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    '-- Card and port values --

    Private Sub cboCardNum_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
                                            Handles cboCardNum.SelectedIndexChanged
        Dim CardNum As Integer
        Dim Success As Boolean
        Dim LastState As Boolean

        Try
            ' Selections made by the code itself, including the revert below, are skipped here.
            If Not m_IgnoreClicks Then
                If cboCardNum.SelectedIndex >= 0 Then
                    CardNum = DirectCast(cboCardNum.SelectedItem, clsItemForList).ItemVal
                Else
                    ' With no selection the card number becomes -1, which differs from any real
                    ' card and so still goes through the switch check.
                    CardNum = -1
                End If
                ' Choosing the card already shown does nothing. For example, with m_LastCardNum at
                ' 2, picking card 2 again skips the reload entirely.
                If CardNum <> m_LastCardNum Then
                    Success = True
                    ' If HandleItemSwitched refuses the switch, the combo is set back to
                    ' m_LastCardNum while clicks are ignored, and the previous m_IgnoreClicks
                    ' value is restored afterwards. The reload is skipped only when that revert
                    ' succeeds. If the old value can't be found in the list, Success stays True
                    ' and the new card is loaded.
                    If Not HandleItemSwitched() Then
                        Try
                            LastState = m_IgnoreClicks
                            m_IgnoreClicks = True
                            If modUtility.SelectComboByValue(cboCardNum, m_LastCardNum) Then
                                Success = False
                            End If
                        Catch ex As Exception
                            Trace.WriteLine(ex.ToString())
                        Finally
                            m_IgnoreClicks = LastState
                        End Try
                    End If
                    If Success Then
                        LoadData(False, True)
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    '-- Hunt Group Codes Data Grid --

    Private Sub dgHuntGroups_CellValueChanged(ByVal eventSender As System.Object, _
                                   ByVal eventArgs As System.Windows.Forms.DataGridViewCellEventArgs) _
                                   Handles dgHuntGroups.CellValueChanged
        Dim NewVal As String = ""
        Dim OldVal As String = ""
        Dim hlpRow As DataGridViewRow

        Try
            If Not m_IgnoreClicks Then
                SetChangedState(True)
                hlpRow = dgHuntGroups.Rows(eventArgs.RowIndex)
                ' The cell value is read into a String, and Nothing becomes an empty string. It is
                ' then trimmed, and anything that is not all digits is cleared completely. For
                ' example, " 12 " becomes "12", while "1a" becomes "".
                OldVal = hlpRow.Cells(eventArgs.ColumnIndex).Value
                If OldVal Is Nothing Then OldVal = ""
                NewVal = VB.Trim(OldVal)
                If VB.Len(NewVal) > 0 Then
                    If Not AllDigits(NewVal) Then NewVal = ""
                End If
                ' The cleaned value is written back only if it differs, with clicks ignored so
                ' that the write's own CellValueChanged event does not run this logic again. The
                ' guard is set back to False afterwards rather than to its earlier value.
                If VB.StrComp(NewVal, OldVal) <> 0 Then
                    Try
                        m_IgnoreClicks = True
                        hlpRow.Cells(eventArgs.ColumnIndex).Value = NewVal
                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString())
                    Finally
                        m_IgnoreClicks = False
                    End Try
                End If
                ' The hunt warning is re-checked after every user edit, whether or not the value
                ' was changed.
                CheckForHuntWarning()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub dgHuntGroups_CurrentCellDirtyStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
                                                          Handles dgHuntGroups.CurrentCellDirtyStateChanged
        Try

            If Not m_IgnoreClicks Then
                ' The form is marked changed as soon as a cell becomes dirty, before the edit is
                ' committed.
                SetChangedState(True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub dgHuntGroups_KeyDown(ByVal eventSender As System.Object, _
                                     ByVal eventArgs As System.Windows.Forms.KeyEventArgs) _
                                     Handles dgHuntGroups.KeyDown
        Try

            If eventArgs.KeyCode = Keys.Delete Then
                If dgHuntGroups.SelectedCells.Count > 0 Then
                    ' Only the first selected cell is cleared. Setting its value raises
                    ' CellValueChanged, which marks the form changed and re-checks the hunt
                    ' warning.
                    dgHuntGroups.SelectedCells(0).Value = ""
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub dgHuntGroups_LostFocus(ByVal eventSender As System.Object, _
                                       ByVal eventArgs As System.EventArgs) _
                                       Handles dgHuntGroups.LostFocus
        Try

            dgHuntGroups.ClearSelection()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub dgHuntGroups_EditingControlShowing(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs) Handles dgHuntGroups.EditingControlShowing
        Try

            ' The editing control can be reused from cell to cell, so removing the handler before
            ' adding it keeps exactly one KeyPress handler attached. Removing a handler that is
            ' not attached has no effect.
            RemoveHandler e.Control.KeyPress, AddressOf NumericCellKeyPress
            AddHandler e.Control.KeyPress, AddressOf NumericCellKeyPress

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub NumericCellKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        Try

            ' Control characters are let through so that Backspace and similar keys still work.
            ' Text that arrives without a key press is caught by the digit check in
            ' CellValueChanged.
            If Not Char.IsDigit(e.KeyChar) AndAlso _
               Not Char.IsControl(e.KeyChar) Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    '-- VOX Info --

    Private Sub pbVOXInfo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
                                Handles pbVOXInfo.Click
        Dim hlpStr As String = ""
        Dim Success As Boolean
        Dim ShowInfo As Boolean
        Dim FuncStr As String
        Dim sTrans As String = ""

        Try
            ShowInfo = True
            ' When the device type is known and a VOX conflict is possible, clicking the icon
            ' offers to disable mapped inputs set to standard function 0 instead of showing the
            ' tooltip. Answering No does neither.
            If m_DevType >= 0 AndAlso VoxConflictPossible(m_DevType) Then
                ShowInfo = False
                FuncStr = VoipDeviceInfo.DeviceInfo.GetInputFunctionDesc(InputStyles.Standard, 0)
                hlpStr = "Disable mapped inputs configured for " & FuncStr & "?"
                If MsgBox(hlpStr, MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton1, "Disable Inputs") = MsgBoxResult.Yes Then
                    Try
                        Success = True
                        Cursor = Cursors.WaitCursor
                        ' Disabling the inputs and marking the box as needing an update happen in
                        ' one transaction. Either failure rolls back, and the VOX state and main
                        ' form are updated only after a successful commit.
                        If Not dbAccess.Transaction_Begin(sTrans) Then
                            Success = False
                        Else
                            If Success AndAlso Not dbAccess.Inputs_DisableStndFunction(m_MacNum, m_ChannelNum, 0, m_ConfigStyle) Then Success = False
                            If Success AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then Success = False
                            If Not Success Then
                                dbAccess.Transaction_Rollback()
                            Else
                                Success = dbAccess.Transaction_Commit()
                                If Success Then
                                    CheckVOXInfoState(m_DevType)
                                    frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        Success = False
                        dbAccess.Transaction_Rollback(sTrans)
                        Trace.WriteLine(ex.ToString())
                    Finally
                        Cursor = Cursors.Default
                        ' The error message appears whenever Success is False, including when the
                        ' transaction could not be started or an exception was thrown.
                        If Not Success Then
                            hlpStr = "Mapped inputs could not be disabled at this time."
                            MsgBox(hlpStr, MsgBoxStyle.Exclamation, "Data Error")
                        End If
                    End Try
                End If
            End If
            If ShowInfo Then
                ' The icon's tooltip text is shown on click, but only when that text is not empty.
                hlpStr = ToolTip1.GetToolTip(pbVOXInfo)
                If hlpStr IsNot Nothing AndAlso hlpStr.Length > 0 Then ToolTip1.Show(hlpStr, pbVOXInfo)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    '-- Channel Mode --

    Private Sub rbLineOut_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
                                         Handles rbLineOut.CheckedChanged
        Try

            ' CheckedChanged fires both when the button becomes checked and when it is cleared,
            ' and SetupModeButton is called in both cases.
            SetupModeButton(rbLineOut)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

End Class
