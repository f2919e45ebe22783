Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' Properties page for the device with MacNum, shown on every device's Properties tab: the
''' device name and the tool's comments about the device. The comments stay in the tool; a new
''' name is sent to the device and to the devices that list it.
''' </summary>
Friend Class frmProperties

    ''' <summary>
    ''' Key of the device shown. LoadData looks the device up by it, and a key that finds no record
    ''' hides the edit group and the buttons.
    ''' </summary>
    Private m_MacNum As String = ""
    ''' <summary>
    ''' -1 means no device is loaded. Each use goes through DEVINFO.IsValidDevice, so with -1
    ''' neither the MaxLength nor the name-length check applies.
    ''' </summary>
    Private m_DevType As Integer = -1
    ''' <summary>
    ''' Name as last loaded or committed. SaveData compares against it in binary mode, so "Lobby"
    ''' against "lobby" counts as a rename.
    ''' </summary>
    Private m_OrigName As String = ""
    ''' <summary>
    ''' Changed only through SetChangedState. When it is False, SaveData returns True without
    ''' opening a transaction.
    ''' </summary>
    Private m_InfoChanged As Boolean
    Private m_IgnoreClicks As Boolean
    Private m_Scaler As New GuiScaler

    ''' <summary>
    ''' The flag is raised before InitializeComponent so that any TextChanged event raised while the
    ''' designer fills the text boxes is ignored by FieldChanged, and the pending-changes state is
    ''' not touched before the form exists.
    ''' </summary>
    Public Sub New()
        m_IgnoreClicks = True
        InitializeComponent()
        m_IgnoreClicks = False
    End Sub

    ''' <summary>
    ''' The base scaling runs first, so the scaler sees the new factor before SetupButtonImages
    ''' chooses between the large and small images.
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
    ''' LoadData saves and restores the flag itself, and here it would restore True. The Finally
    ''' block then turns clicks back on.
    ''' </summary>
    Private Sub frmProperties_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_IgnoreClicks = True
            SetChangedState(False)
            LoadData()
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

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            ApplyChanges()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Cancel discards edits by reloading from the database.
            LoadData()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Typing in either box enables Apply and Cancel, except while code is filling the boxes.
    ''' </summary>
    Private Sub FieldChanged(ByVal eventSender As Object, ByVal e As EventArgs) Handles txtName.TextChanged, txtComments.TextChanged
        Try
            If m_IgnoreClicks Then Exit Sub
            SetChangedState(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Allow_ToolString_Only leaves the key code at 0 for a rejected character, and that key is
    ''' swallowed. An exception also swallows the key.
    ''' </summary>
    Private Sub txtName_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtName.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_ToolString_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' The generic message appears only when SaveData failed without showing its own. For example,
    ''' a failed Transaction_Begin returns False with MsgShown still False.
    ''' </summary>
    Private Function ApplyChanges() As Boolean
        Dim RetVal As Boolean
        Dim MsgShown As Boolean
        Try
            RetVal = SaveData(MsgShown)
            If Not RetVal And Not MsgShown Then
                MsgBox("Modified properties could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return RetVal
    End Function

    Public Function LoadData() As Boolean
        ' The caller's suppression state is kept, so a call from the Load handler stays suppressed
        ' when LoadData returns.
        Dim PrevIgnoreClicks As Boolean = m_IgnoreClicks
        Dim RetVal As Boolean = True
        Dim BoxItem As dbBox = Nothing

        Try
            m_IgnoreClicks = True
            m_DevType = -1
            m_OrigName = ""
            ' The fields are cleared first, so a failed lookup leaves them blank and never shows
            ' the previous device's data.
            txtName.Text = ""
            txtComments.Text = ""

            If Not dbAccess.Boxes_GetItem(BoxItem, m_MacNum) OrElse BoxItem Is Nothing Then
                RetVal = False
                GroupBox1.Visible = False
                PanelButtons.Visible = False
            Else
                GroupBox1.Visible = True
                PanelButtons.Visible = True
                m_DevType = BoxItem.DevType
                m_OrigName = BoxItem.BoxName
                ' The box's limit follows the device type. An unknown type keeps whatever limit
                ' the box already had.
                If DEVINFO.IsValidDevice(m_DevType) Then txtName.MaxLength = DEVINFO(m_DevType).BoxNameLen
                txtName.Text = m_OrigName
                txtComments.Text = dbAccess.Comments_GetText(m_MacNum)
            End If

        Catch ex As Exception
            RetVal = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' This runs even after a failed load, so Apply and Cancel always end disabled and the
            ' main form is told nothing is pending.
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
        ' Each later step runs only while this stays True, so the first failure skips the rest and
        ' leads to the rollback.
        Dim SavedOK As Boolean = True
        Dim TrxID As String = ""
        Dim NewName As String
        Dim NewComments As String
        Dim NameChanged As Boolean
        Dim CommentsChanged As Boolean = False
        Dim BoxListChanged, CodeListChanged, SIPListChanged As Boolean
        Dim BoxMacs As List(Of String) = Nothing
        Dim CodeMacs As List(Of String) = Nothing
        Dim SIPMacs As List(Of String) = Nothing

        Try
            MsgShown = False
            ' With nothing changed, Apply counts as a success and the database is not touched.
            If Not m_InfoChanged Then Return True

            ' The name is trimmed and passed through FixStringForTool, then written back so the
            ' box shows the form that will be stored.
            NewName = FixStringForTool(Trim(txtName.Text))
            NewComments = txtComments.Text
            txtName.Text = NewName

            If NewName.Length = 0 Then
                MsgShown = True
                MsgBox("A device name is required.", MsgBoxStyle.Exclamation, "Invalid Data")
                txtName.Focus()
                Return False
            ElseIf DEVINFO.IsValidDevice(m_DevType) AndAlso NewName.Length > DEVINFO(m_DevType).BoxNameLen Then
                MsgShown = True
                MsgBox("The device name may not be longer than " & DEVINFO(m_DevType).BoxNameLen & " characters.", MsgBoxStyle.Exclamation, "Invalid Data")
                txtName.Focus()
                Return False
            End If
            NameChanged = (StrComp(NewName, m_OrigName, CompareMethod.Binary) <> 0)

            ' The cursor is reset in the Finally block on every exit path, including the early
            ' Return below.
            Cursor = Cursors.WaitCursor

            ' A failed begin returns False with MsgShown False, so ApplyChanges shows its generic
            ' message.
            If Not dbAccess.Transaction_Begin(TrxID) Then Return False

            ' The comments are written in every save, even when only the name changed. They share
            ' the transaction with the rename.
            If SavedOK AndAlso Not dbAccess.Comments_AddEdit(m_MacNum, NewComments, CommentsChanged) Then SavedOK = False

            If SavedOK AndAlso NameChanged Then
                ' Boxes_SetNameWithSynch reports which kinds of lists on other devices held this
                ' name. Only those kinds are flagged below.
                If Not dbAccess.Boxes_SetNameWithSynch(m_MacNum, NewName, BoxListChanged, CodeListChanged, SIPListChanged) Then SavedOK = False
                If SavedOK AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then SavedOK = False
                ' Devices that list this one get the new name too.
                If SavedOK AndAlso BoxListChanged AndAlso Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.BoxList, BoxMacs) Then SavedOK = False
                If SavedOK AndAlso CodeListChanged AndAlso Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.CodeList, CodeMacs) Then SavedOK = False
                If SavedOK AndAlso SIPListChanged AndAlso Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.SIPAddressList, SIPMacs) Then SavedOK = False
            End If

            If Not SavedOK Then
                dbAccess.Transaction_Rollback()
                Return False
            End If

            ' The form and the main window are updated only after a successful commit, so they
            ' never show state that was rolled back.
            RetVal = dbAccess.Transaction_Commit()

            If RetVal Then
                SetChangedState(False)
                ' Comments made only of whitespace count as no comments for the main window's
                ' marker.
                frmMaine.DefInstance.SetBoxHasComments(m_MacNum, Not String.IsNullOrWhiteSpace(NewComments))
                If NameChanged Then
                    ' Once committed, the new name becomes the baseline, so pressing Apply again
                    ' with the same text is not treated as a rename.
                    m_OrigName = NewName
                    frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                    frmMaine.DefInstance.UpdateBoxDesc(m_MacNum, NewName)
                    ' Each list is Nothing unless its flag was set and the flagging step filled
                    ' it.
                    If BoxMacs IsNot Nothing AndAlso BoxMacs.Count > 0 Then frmMaine.DefInstance.SetListUpdateRequired(True, BoxMacs)
                    If CodeMacs IsNot Nothing AndAlso CodeMacs.Count > 0 Then frmMaine.DefInstance.SetListUpdateRequired(True, CodeMacs)
                    If SIPMacs IsNot Nothing AndAlso SIPMacs.Count > 0 Then frmMaine.DefInstance.SetListUpdateRequired(True, SIPMacs)
                End If
            End If

        Catch ex As Exception
            RetVal = False
            ' An exception rolls back the transaction opened under TrxID before False is returned.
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
            ' The main form is told first. If that call throws, the buttons and flag keep their
            ' old state and False is returned.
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

End Class
