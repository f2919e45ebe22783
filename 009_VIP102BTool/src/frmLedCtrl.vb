' Lets the user choose how the LED behaves for speaker faults and line faults on the device
' identified by MacNum, and stores the choice through dbAccess. On load the two combo boxes are
' filled with the same three modes and then set from the stored record, or from defaults when
' there is none. Any user change to a combo marks the form as changed. Apply saves the change in
' one transaction that also flags the box as needing an update. Cancel reloads the stored values,
' and Copy saves first and then opens the copy dialog. m_IgnoreClicks stops selections made in
' code from counting as user edits.
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Friend Class frmLedCtrl

    ''' <summary>
    ''' Must be set before the form loads, because LoadData and SaveData read and write the record
    ''' for this value.
    ''' </summary>
    Private m_MacNum As String

    ''' <summary>
    ''' Kept in step with the Apply and Cancel buttons by SetChangedState; SaveData writes nothing
    ''' while it is False.
    ''' </summary>
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' While True, FieldChanged returns at once, so selections made in code do not raise the
    ''' changed state.
    ''' </summary>
    Private m_IgnoreClicks As Boolean

    Private m_Scaler As New GuiScaler

    Public Sub New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The base class scales first and the new factor is recorded next, so UseLargeImages reflects
    ''' the new size when the images are swapped.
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
    ''' Clicks are ignored before the combos are filled, because setting SelectedIndex there raises
    ''' FieldChanged. The Finally block turns clicks back on even if loading throws.
    ''' </summary>
    Private Sub frmLedCtrl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            m_IgnoreClicks = True
            SetChangedState(False)
            SetupControls()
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

    ''' <summary>
    ''' Discards edits by reloading the stored values; LoadData also clears the changed state.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Try

            LoadData()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCopy.Click

        Try
            ' Unsaved edits are written before the copy dialog opens; if the save fails, the
            ' dialog is not shown.
            If Not ApplyChanges() Then Exit Sub

            Dim frm As New frmCopySettings
            frm.CopyType = frmCopySettings.CopyTypes.CopyLedCtrl
            frm.MacNum = m_MacNum
            frm.ShowDialog()
            frm.Dispose()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Both combos share this handler, which refreshes the Historical note and marks the form as
    ''' changed.
    ''' </summary>
    Private Sub FieldChanged(ByVal eventSender As Object, ByVal e As EventArgs) Handles cboSpeakerFault.SelectedIndexChanged, cboLineFault.SelectedIndexChanged

        Try

            If m_IgnoreClicks Then Exit Sub

            SetupHistMsg()
            SetChangedState(True)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' SaveData reports through MsgShown whether it already showed a message; the generic warning
    ''' appears only for a failure without one. When nothing has changed, SaveData returns True, so
    ''' this returns True without writing.
    ''' </summary>
    Private Function ApplyChanges() As Boolean

        Dim RetVal As Boolean
        Dim MsgShown As Boolean

        Try
            RetVal = SaveData(MsgShown)
            If Not RetVal And Not MsgShown Then
                MsgBox("Modified LED settings could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

    ''' <summary>
    ''' Gives the text shown in both combos; a mode not listed here gets an empty string.
    ''' </summary>
    Private Function GetLedModeDesc(ByVal Mode As LED_Modes) As String

        Select Case Mode
            Case LED_Modes.Ignore
                Return "Ignore : ( off during fault )"
            Case LED_Modes.Track
                Return ("Track : ( on during fault )")
            Case LED_Modes.Historical
                Return ("Historical : ( on during fault, blinks after )")
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' Returns False when no record exists or when a stored value matches no list item, yet the
    ''' form still shows usable values in both cases. The previous m_IgnoreClicks is saved and
    ''' restored rather than cleared, so a call from Load leaves clicks off until Load itself
    ''' finishes.
    ''' </summary>
    Function LoadData() As Boolean

        Dim PrevIgnoreClicks As Boolean

        Try
            Dim RetVal As Boolean
            Dim ItemFound As Boolean
            Dim dataItem As dbLedCtrl = Nothing

            RetVal = True

            PrevIgnoreClicks = m_IgnoreClicks
            m_IgnoreClicks = True

            ItemFound = dbAccess.LedCtrl_GetItem(m_MacNum, dataItem)
            ' With no stored record, a default item for this MacNum is shown instead; it is saved
            ' only if the user then changes a combo and applies.
            If Not ItemFound Then
                RetVal = False
                dataItem = New dbLedCtrl
                InitDefaults(dataItem)
                dataItem.MacNum = m_MacNum
            End If

            If SelectComboByValue(cboSpeakerFault, dataItem.SpeakerFault) = False Then
                RetVal = False
                ' When the stored value has no match, the item whose value is 0 is selected
                ' instead.
                SelectComboByValue(cboSpeakerFault, 0)
            End If
            If SelectComboByValue(cboLineFault, dataItem.LineFault) = False Then
                RetVal = False
                SelectComboByValue(cboLineFault, 0)
            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False

        Finally

            ' These run even after an exception, so the note and the buttons always match what is
            ' shown and nothing is left marked as changed.
            SetupHistMsg()
            SetChangedState(False)
            m_IgnoreClicks = PrevIgnoreClicks

        End Try

    End Function

    Function SaveData(ByRef MsgShown As Boolean) As Boolean

        Dim SavedOK As Boolean
        Dim RetVal As Boolean
        Dim LogMsg As String = ""

        Try
            RetVal = False
            MsgShown = False
            SavedOK = True

            If m_InfoChanged = False Then
                RetVal = True
                Return RetVal
            End If

            Cursor = System.Windows.Forms.Cursors.WaitCursor

            ' The item starts from defaults, so a combo with no selection keeps its default value
            ' rather than an old stored value.
            Dim newItem As New dbLedCtrl
            InitDefaults(newItem)

            newItem.MacNum = m_MacNum

            If Not cboSpeakerFault.SelectedItem Is Nothing Then
                newItem.SpeakerFault = CType(cboSpeakerFault.SelectedItem, clsItemForList).ItemVal
            End If

            If Not cboLineFault.SelectedItem Is Nothing Then
                newItem.LineFault = CType(cboLineFault.SelectedItem, clsItemForList).ItemVal
            End If

            ' If the transaction cannot begin, False is returned with nothing written and no
            ' rollback.
            If dbAccess.Transaction_Begin(LogMsg) = False Then
                SavedOK = False
                Return RetVal
            End If

            If SavedOK Then
                If dbAccess.LedCtrl_AddEdit(newItem) = False Then
                    SavedOK = False
                End If
            End If

            ' The LED record and the box's update flag are written in one transaction, so either
            ' failure rolls back both.
            If SavedOK Then
                If dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) = False Then
                    SavedOK = False
                End If
            End If

            If SavedOK = False Then
                dbAccess.Transaction_Rollback()
                ' RetVal is still False here, so the caller sees a failure.
                Exit Function
            End If

            RetVal = dbAccess.Transaction_Commit()

            ' Only after a successful commit are the changes cleared and the main form told that
            ' this box needs an update.
            If RetVal Then
                SetChangedState(False)
                frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
            End If

            Return RetVal

        Catch ex As Exception
            dbAccess.Transaction_Rollback(LogMsg)
            Trace.WriteLine(ex.ToString)
            Return RetVal

        Finally
            ' The cursor goes back to Default on every exit path, including the early returns.
            Cursor = System.Windows.Forms.Cursors.Default

        End Try
    End Function

    ''' <summary>
    ''' Keeps the main form's pending flag, both buttons and m_InfoChanged in step; returns False if
    ''' any of these throws.
    ''' </summary>
    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean

        Try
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

            ' Large or small images are chosen from the scale factor that ScaleControl last
            ' recorded.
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
    ''' Both combos get the same modes in the same order, and each item's value is the mode's
    ''' integer value, so index 0 is Ignore in both.
    ''' </summary>
    Private Function SetupControls() As Boolean

        Try
            cboSpeakerFault.Items.Clear()
            cboLineFault.Items.Clear()
            ' Get a list of all of the supported modes

            Dim ModeList As New List(Of LED_Modes)
            ModeList.Add(LED_Modes.Ignore)
            ModeList.Add(LED_Modes.Track)
            ModeList.Add(LED_Modes.Historical)

            Dim ModeDesc As String
            For Each Mode As LED_Modes In ModeList
                ModeDesc = GetLedModeDesc(Mode)
                cboSpeakerFault.Items.Add(New clsItemForList(CInt(Mode), ModeDesc))
                cboLineFault.Items.Add(New clsItemForList(CInt(Mode), ModeDesc))
            Next

            ' Set the default index ( this should not have to be done but good form to set the default )

            cboSpeakerFault.SelectedIndex = 0
            cboLineFault.SelectedIndex = 0
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    Private Sub SetupHistMsg()

        Dim ShowTag As Boolean
        Dim CurrItem As clsItemForList

        Try
            ' ShowTag starts False, so the speaker check always runs; the line check runs only if
            ' the speaker combo is not Historical.
            ShowTag = False

            If Not ShowTag Then
                CurrItem = cboSpeakerFault.SelectedItem
                If Not CurrItem Is Nothing Then
                    If CType(CurrItem.ItemVal, LED_Modes) = LED_Modes.Historical Then
                        ShowTag = True
                    End If
                End If
            End If

            If Not ShowTag Then
                CurrItem = cboLineFault.SelectedItem
                If Not CurrItem Is Nothing Then
                    If CType(CurrItem.ItemVal, LED_Modes) = LED_Modes.Historical Then
                        ShowTag = True
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally

            ' Set in Finally so the note is updated even if reading a selection throws; in that
            ' case it is hidden unless Historical was already found.
            lblHistMsg.Visible = ShowTag

        End Try

    End Sub
End Class
