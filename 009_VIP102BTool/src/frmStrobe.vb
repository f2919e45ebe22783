Imports VoipDataAccess.DataItems

''' <summary>
''' Settings panel for one device's strobe, keyed by MacNum. MacNum must be set before the form
''' loads, because Load reads groups and the strobe record for it at once.
''' </summary>
Friend Class frmStrobe
    Inherits Form
    Private m_MacNum As String
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' While True, FieldChanged ignores control events, so values set in code are not taken as user
    ''' edits.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    Private m_Scaler As New GuiScaler

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The scale factor decides between large and small images, so button images are rebuilt after
    ''' each scaling.
    ''' </summary>
    Protected Overrides Sub ScaleControl(factor As System.Drawing.SizeF, specified As System.Windows.Forms.BoundsSpecified)
        Try
            Call MyBase.ScaleControl(factor, specified)

            m_Scaler.AdjustCurrentFactor(factor)
            Call SetupButtonImages()
        Catch ex As Exception
            Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmStrobe_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            m_IgnoreClicks = True

            Call SetChangedState(False)
            Call LoadData(True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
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

    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdApply.Click
        Try
            ApplyChanges()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Try
            LoadData(False)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub cmdCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCopy.Click
        Try
            ' Pending edits must save first. If the save fails, the copy dialog is not opened.
            If ApplyChanges() Then
                Dim CopySettings As New frmCopySettings

                CopySettings.CopyType = frmCopySettings.CopyTypes.CopyStrobe
                CopySettings.MacNum = m_MacNum
                Call CopySettings.ShowDialog()
                CopySettings.Dispose()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdMaster_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdMaster.Click
        Try
            If ApplyChanges() Then
                Dim StrobeMaster As New frmStrobeMaster

                StrobeMaster.SourceMac = m_MacNum
                Call StrobeMaster.ShowDialog()
                If StrobeMaster.ChangesMade Then
                    ' The master dialog may have changed this device's Sync Master flag, so the
                    ' form reloads when it reports changes.
                    Call LoadData(False)
                End If
                StrobeMaster.Dispose()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub FieldChanged(ByVal eventSender As System.Object, ByVal e As System.EventArgs) Handles chkSyncMaster.CheckedChanged, cboStrobeGroup.SelectedIndexChanged
        Try
            If Not m_IgnoreClicks Then
                Call SetChangedState(True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ' checks for changes pending and saves changes.
    Private Function ApplyChanges() As Boolean
        Dim Result As Boolean
        Dim ErrShown As Boolean

        Try
            Result = SaveData(ErrShown)
            If Not Result And Not ErrShown Then
                ' if changes were not saved, but no error message was displayed, give the user one
                MsgBox("Modified Strobe settings could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If

            Return (Result)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return (Result)
        End Try
    End Function


    Private Function FillGroups(ByVal HasScope As Boolean) As Boolean
        Try
            Dim Result As Boolean = True
            Dim GroupList As List(Of dbGroup) = Nothing

            cboStrobeGroup.BeginUpdate()
            cboStrobeGroup.Items.Clear()
            ' The blank first entry lets a device have no group. LoadData selects it as the
            ' default, and saving it stores "" and turns SendAudio off.
            cboStrobeGroup.Items.Add(New clsItemForStrList("", ""))
            ' With an empty MacNum only the blank entry is listed and the fill reports failure.
            If m_MacNum.Length = 0 Then
                Result = False
            ElseIf Not dbAccess.Groups_GetByBox(m_MacNum, GroupList) Then
                Result = False
            Else
                For Each GroupItem As dbGroup In GroupList
                    ' only record's with a scope that matches the current scope should be selectable
                    ' to avoid accidentally setting a control unit for open circuit audio with an incompatible scope.
                    ' if we are loading the scope value, the all zone groups should also be available
                    If (HasScope) Or (Not HasScope) And GroupItem.ScopeID = 0 Then
                        Call cboStrobeGroup.Items.Add(New clsItemForStrList(GroupItem.GroupID, GroupItem.ToString))
                    End If
                Next
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' EndUpdate is in Finally so the combo is always redrawn, even when the group lookup
            ' fails.
            Call cboStrobeGroup.EndUpdate()
        End Try
    End Function

    ' loads the data to the form.
    Public Function LoadData(ByVal InitForDevice As Boolean) As Boolean
        ' Declared outside Try so Finally can read it. It stays False when no strobe record is
        ' found.
        Dim SyncMaster As Boolean
        Dim OldIgnoreValue As Boolean

        Try
            Dim Result As Boolean = True
            Dim StrobeItem As dbStrobe = Nothing

            ' The old flag is restored rather than cleared, because Load calls this while the flag
            ' is already True.
            OldIgnoreValue = m_IgnoreClicks
            m_IgnoreClicks = True
            If (InitForDevice) AndAlso (Not SetupForDevice()) Then
                Result = False
            End If
            ' Controls are reset first, so a device with no strobe record shows defaults instead
            ' of values left on screen.
            chkSyncMaster.Checked = False
            If cboStrobeGroup.Items.Count > 0 Then
                cboStrobeGroup.SelectedIndex = 0
            End If
            If Not dbAccess.Strobe_GetItem(m_MacNum, StrobeItem) Then
                Result = False
            Else
                SyncMaster = StrobeItem.SyncMaster
                chkSyncMaster.Checked = SyncMaster
                If Not SelectStrComboByValue(cboStrobeGroup, StrobeItem.StrobeGroup) Then
                    Result = False
                End If
            End If

            Return (Result)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return (False)
        Finally
            SetSyncMasterState(SyncMaster)
            ' Loading always leaves no pending changes, even when part of the load failed.
            SetChangedState(False)
            m_IgnoreClicks = OldIgnoreValue

        End Try
    End Function
    ' We return a boolean to indicate if the function was able to save the changes without
    ' error.  If the return value is true, the user can change to another tab.  If it is
    ' false, the user should stay on the current tab
    Public Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim Result As Boolean = True
        Dim Success As Boolean = False
        Dim TranRes As String = ""

        Try
            Dim NewValues As dbStrobe = Nothing

            MsgShown = False

            ' if no fields have changed, there is no need to save
            If Not m_InfoChanged Then
                Success = True
            Else
                Dim UpdateList As List(Of String) = Nothing
                Dim DoUpdate As Boolean
                Dim SaveOK As Boolean = True

                ' if the Sync Master option is selected, make sure another device is not already the Sync Master.
                If chkSyncMaster.Checked AndAlso (dbAccess.Strobe_GetNumSyncMaster(m_MacNum) > 0) Then
                    Select Case MsgBox("Another device is already set to be the Sync Master.  Do you want to clear that device use the current device instead?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Exclamation, "Multiple Sync Masters")
                        Case MsgBoxResult.Yes
                            DoUpdate = True

                        Case MsgBoxResult.No
                            ' No keeps the save going, but this device is stored as not being the
                            ' Sync Master.
                            chkSyncMaster.Checked = False

                        ' Cancel aborts the save. MsgShown stops ApplyChanges from adding its
                        ' generic error.
                        Case Else
                            MsgShown = True
                            SaveOK = False

                    End Select
                End If
                If SaveOK Then
                    Me.Cursor = Cursors.WaitCursor

                    ' The stored record is reused so fields not on this form are kept. If none
                    ' exists, a new one is made for this MacNum.
                    If Not dbAccess.Strobe_GetItem(m_MacNum, NewValues) Then
                        NewValues = New dbStrobe
                        NewValues.MacNum = m_MacNum
                    End If

                    NewValues.SyncMaster = chkSyncMaster.Checked
                    If cboStrobeGroup.SelectedItem Is Nothing Then
                        NewValues.StrobeGroup = ""
                    Else
                        NewValues.StrobeGroup = DirectCast(cboStrobeGroup.SelectedItem, clsItemForStrList).ItemVal
                    End If
                    If String.IsNullOrWhiteSpace(NewValues.StrobeGroup) Then
                        NewValues.SendAudio = False
                    End If

                    ' Clearing other masters, saving this record and flagging the upload share one
                    ' transaction. Any failure rolls all of them back.
                    If Not dbAccess.Transaction_Begin(TranRes) Then
                        ' if we were not able to start the transaction, a message was probably display, so
                        ' we will not show another.
                        Result = False
                    Else

                        ' clear the sync master for all other devices in the same system
                        If (Result) AndAlso (DoUpdate) Then
                            ' UpdateList gets the devices whose Sync Master flag was cleared. They
                            ' are marked for upload only after the commit.
                            If Not dbAccess.Strobe_ClearSyncMaster(m_MacNum, UpdateList) Then
                                Result = False
                            End If
                        End If

                        ' save the current item
                        If (Result) AndAlso (Not dbAccess.Strobe_AddEdit(NewValues)) Then
                            Result = False
                        End If

                        ' any change to a group or strobe requires an upload
                        If (Result AndAlso (Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum))) Then
                            Result = False
                        End If

                        If Not Result Then
                            dbAccess.Transaction_Rollback()
                        Else
                            ' Form state and the main window change only after a successful
                            ' commit.
                            Success = dbAccess.Transaction_Commit()
                            If Success Then
                                Call SetChangedState(False)
                                Call SetSyncMasterState(NewValues.SyncMaster)
                                Call frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)

                                ' if we modified other devices, we need to mark them for upload
                                If DoUpdate Then
                                    Call frmMaine.DefInstance.SetListUpdateRequired(True, UpdateList)
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Success, not Result, is returned. It is True when nothing had changed and no save
            ' was needed.
            Return (Success)

        Catch ex As Exception
            Result = False
            Call dbAccess.Transaction_Rollback(TranRes)
            Trace.WriteLine(ex.ToString)
            Return (Success)
        Finally
            ' The cursor is reset in Finally so every exit path, including the exception path,
            ' restores it.
            Me.Cursor = Cursors.Default
        End Try
    End Function

    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
        Try
            ' change the icon in the tree to indicate that pending changes exist
            Call frmMaine.DefInstance.SetChangesPending(ChangedState)

            ' set the state of the Apply & Cancel buttons depending on whether
            ' any changes exist
            cmdApply.Enabled = ChangedState
            cmdCancel.Enabled = ChangedState

            ' make a note that the data we are displaying has been modified (but not saved yet)
            m_InfoChanged = ChangedState

            Return (True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return (False)
        End Try
    End Function

    Private Sub SetSyncMasterState(ByVal CurrentIsMaster As Boolean)
        Try
            Dim LargeImages As Boolean
            Dim SyncMasterCnt As Integer

            LargeImages = m_Scaler.UseLargeImages
            ' check how many device in the current system have been set as a Sync Master
            SyncMasterCnt = dbAccess.Strobe_GetNumSyncMaster("")
            If SyncMasterCnt = 1 Then
                ' if only one unit is linked to a group, it can be valid
                If CurrentIsMaster Then
                    ' The Strobe resources are converted with ToBitmap, while the other resources
                    ' are cast straight to Image.
                    cmdMaster.Image = CType(If(LargeImages, My.Resources.StrobeLarge, My.Resources.StrobeSmall).ToBitmap, Image)
                    lblSyncMsg.Text = "This device is set to be the Sync Master."
                Else
                    cmdMaster.Image = CType(If(LargeImages, My.Resources.InfoLarge, My.Resources.InfoSmall), Image)
                    lblSyncMsg.Text = "Another device is set to be the Sync Master."
                End If
            Else
                cmdMaster.Image = CType(If(LargeImages, My.Resources.WarningLarge, My.Resources.WarningSmall), Image)
                If SyncMasterCnt > 1 Then
                    lblSyncMsg.Text = "Multiple Sync Master devices have been selected."
                Else
                    lblSyncMsg.Text = "A valid Sync Master device has not been selected."
                End If
                ' This only ever raises the conflict flag. No path here clears it.
                Call frmMaine.DefInstance.SetConflictsExist(True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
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
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' If the box lookup fails, HasScope stays False. Groups are still filled, but only those with
    ''' ScopeID 0, and the result is False.
    ''' </summary>
    Private Function SetupForDevice() As Boolean
        Dim Result As Boolean

        Try
            Dim BoxInfo As dbBox = Nothing
            Dim DevTypeNum As Integer
            Dim DevVersion As System.Version
            Dim HasScope As Boolean = False

            Result = True
            If Not dbAccess.Boxes_GetItem(BoxInfo, m_MacNum) Then
                Result = False
            Else
                ' find the device version
                DevTypeNum = BoxInfo.DevType
                DevVersion = BoxInfo.GetVersion

                ' see if the scope is supported on the current device
                HasScope = DEVINFO(DevTypeNum).ScopeDefs.HasFeature(DevVersion)
            End If

            If Not FillGroups(HasScope) Then
                Result = False
            End If
            Return (Result)

        Catch ex As Exception
            Result = False
            Trace.WriteLine(ex.ToString)
            Return (Result)
        End Try
    End Function
End Class
