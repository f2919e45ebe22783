Option Strict On
Option Explicit On

Imports Nortavio.Common
Imports VoipDeviceInfo

Friend Class frmDialCodeLength

#Region "Public Properties"
    ' (Public) - LengthChanged - True if the dial code length was changed
    Public Property LengthChanged As Boolean = False

    ' (Public) - FoundConflicts - True if conflicting dial code lengths were found
    Public Property FoundConflicts As Boolean = False
#End Region

#Region "Form Events"
    ' (Private) - Form Load Event
    Private Sub frmDialCodeLength_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Initialize Variables
            LengthChanged = False

            ' Set the Form Icon
            Me.Icon = My.Resources.BoxGray

            ' Fill the options in the combo
            With Me.cboLength
                Dim i As Int32

                .Items.Clear()
                For i = 1 To 11
                    .Items.Add(i)
                Next

                ' Try to select the current value
                If CURRENT_CODE_LENGTH >= 1 And CURRENT_CODE_LENGTH <= 11 Then
                    ' Items hold lengths 1 to 11 at indexes 0 to 10. For example, a current length
                    ' of 4 selects index 3.
                    .SelectedIndex = CURRENT_CODE_LENGTH - 1
                Else
                    .SelectedIndex = 0
                End If
            End With

            ' FoundConflicts must be set before the form is shown, because Load reads it once to
            ' choose between the conflict layout and the normal layout.
            If FoundConflicts = True Then
                ' With conflicts, the close box is removed and Cancel is hidden, so the user must
                ' pick a length.
                Me.ControlBox = False
                Me.Text = "Dial Code Length CONFLICTS FOUND"
                Me.lblMsg.Text = "Conflicting Dial Code lengths were found." + ControlChars.NewLine + "Please select the dial code length that should be used by all devices in this system."
                Me.cmdCancel.Visible = False

                ' Set the number of conflicts for each code length
                SetNumConflicts()
            Else
                Me.ControlBox = True
                Me.Text = "Dial Code Length"
                Me.lblMsg.Text = "Please select the dial code length that should be used by all devices in this system."
                Me.cmdCancel.Visible = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Layout runs in Finally, so the controls are centered even when Load throws.
            CenterAllControls()
        End Try
    End Sub

    ' (Private) - Click Event - Cancel Button
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Cancel only closes the form when there are no conflicts, which keeps the conflict dialog
        ' from being dismissed here.
        Try
            ' Close this window
            If FoundConflicts = False Then Me.Close()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' (Private) - Click Event - OK Button
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Declare Variables
        Dim results As MsgBoxResult
        Dim conflictsFound As Boolean = False
        Dim boxesChanged As Boolean = False

        Try
            Dim len As Int32
            Dim msg As String
            Dim isSuccess As Boolean

            ' Initialize Variables
            conflictsFound = False
            ' Both buttons stay disabled while the update runs, to block a second click. The
            ' Finally block turns them back on.
            cmdOK.Enabled = False
            cmdCancel.Enabled = False

            ' Get the selected length
            len = Me.cboLength.SelectedIndex + 1

            ' Do some data checking
            If len < 1 Or len > 11 Then
                MsgBox("A valid dial code length must be selected", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Invalid Data")
            Else
                ' Ask the user if they want to update all boxes
                If FoundConflicts = True Then
                    ' In conflict mode there is no confirmation prompt, and the update always
                    ' runs.
                    results = vbYes
                Else
                    msg = "Set all devices to have a dial code length of " & len & " ?"
                    results = MsgBox(msg, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Set Dial Code Length")
                End If

                If results = vbYes Then
                    ' Set the wait cursor
                    Me.Cursor = Cursors.WaitCursor

                    ' Update the codes
                    isSuccess = dbAccess.Boxes_SetDialCodeLength(len, boxesChanged)
                    ' LengthChanged is set whenever any device record changed, even if the
                    ' program's length stays the same.
                    If boxesChanged = True Then Me.LengthChanged = True

                    ' Set the code globally, if appropriate
                    If isSuccess Or FoundConflicts Then
                        conflictsFound = True
                        If len <> CURRENT_CODE_LENGTH Then
                            CURRENT_CODE_LENGTH = len
                            Me.LengthChanged = True
                        End If
                    End If

                    If isSuccess = False Then
                        Me.Cursor = Cursors.Default
                        MsgBox("Dial code lengths could not be set for all devices.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Data Error")
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
            cmdCancel.Enabled = True
            cmdOK.Enabled = True
            ' The form closes only once a length has been applied. After a failed update outside
            ' conflict mode it stays open so the user can retry.
            If conflictsFound Then Me.Close()
        End Try
    End Sub
#End Region

#Region "Private Methods"
    ' (Private) - Centers all Controls
    Private Sub CenterAllControls()
        Try
            ' Declare Variables
            Dim xFirst As Int32
            Dim xSecond As Int32

            Dim formWidth As Int32 = Me.ClientSize.Width

            ' Position and size each control
            Me.lblMsg.Width = formWidth - (2 * lblMsg.Left)
            Me.lblNote.Width = formWidth - (2 * lblNote.Left)
            Me.cboLength.Left = (formWidth - cboLength.Width) \ 2

            ' Set the position of the two buttons, if both are visible
            If FoundConflicts = True Then
                Me.cmdCancel.Visible = False
                Me.cmdOK.Left = (formWidth - cmdOK.Width) \ 2
            Else
                Me.cmdCancel.Visible = True
                ' xFirst is the designer gap between the buttons, 164 - 75 - 76 = 13. xSecond is
                ' 163. In a form 314 wide, OK goes to 75 and Cancel to 163.
                xFirst = cmdCancel.Left - cmdOK.Left - cmdOK.Width
                xSecond = cmdOK.Width + cmdCancel.Width + xFirst
                cmdOK.Left = (formWidth - xSecond) \ 2
                cmdCancel.Left = cmdOK.Left + cmdOK.Width + xFirst
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ' (Private) - Loads the number of box conflicts for each represented code size
    Private Function SetNumConflicts() As Boolean
        Try
            ' Declare Variables
            Dim x As Int32
            Dim i As Int32
            Dim currLen As Int32
            Dim mostConflicts As Int32
            Dim str As String
            Dim isSuccess As Boolean = False
            Dim cons As VoipDataAccess.DataSupport.BoxConditions
            Dim lst As List(Of VoipDataAccess.DataItems.dbBox) = Nothing
            ' This holds 11 counters, one per length, where index 0 counts length 1.
            Dim numConflicts() As Int32 = New Int32(10) {}

            ' Create the query conditions
            cons = New VoipDataAccess.DataSupport.BoxConditions
            With cons
                .UseScanState = True
                .ScanState = VoipDeviceInfo.DeviceEnums.ScanStates.StateLoaded
                .DevCondition = VoipDeviceInfo.DeviceEnums.DevConditionTypes.UsesCodes
            End With

            ' Get all devices that match the conditions and process each box
            If dbAccess.Boxes_GetAll(lst, cons) = True AndAlso lst.Count > 0 Then
                With lst
                    For x = 0 To .Count - 1
                        ' Get the box's data
                        currLen = .Item(x).DialCodeLength

                        ' Process the box
                        If currLen >= 1 And currLen <= 11 Then
                            ' Lengths outside 1 to 11 are not counted.
                            numConflicts(currLen - 1) += 1
                        End If
                    Next
                End With

                ' Set each combo option to represent the current # of conflicts
                With Me.cboLength
                    For i = 0 To numConflicts.Length - 1
                        If numConflicts(i) <> 0 Then
                            ' The item is still the integer i + 1 here, for example "3". It
                            ' becomes "3 - Currently used by 2 devices". OK still reads the length
                            ' from SelectedIndex + 1.
                            str = CStr(.Items(i))

                            If numConflicts(i) = 1 Then
                                str += " - Currently used by " + CStr(numConflicts(i)) + " device"
                            Else
                                str += " - Currently used by " + CStr(numConflicts(i)) + " devices"
                            End If

                            .Items(i) = str

                            ' The comparison is strictly greater, so on a tie the shorter length
                            ' stays selected. For example, with counts of 2 for length 3 and 2 for
                            ' length 5, length 3 is selected.
                            If numConflicts(i) > mostConflicts Then
                                mostConflicts = numConflicts(i)
                                .SelectedIndex = i
                            End If
                        End If
                    Next
                End With

                ' Everything is OK
                isSuccess = True
            End If

            Return isSuccess

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
#End Region
End Class
