' Handles editing on the input settings form: key filters for each field, change tracking,
' normalising the hours, minutes and seconds boxes, and database edits to one input. Most control
' events go through SetChangedState, unless m_IgnoreClicks is set while code fills the controls
' itself. Hours, minutes and seconds overflow into the next larger unit. Hours are capped at
' MAX_HOURS, which InitBaseControls sets, so it must run before those boxes are edited. The VOX
' and auto-link edits run in one transaction with the box's update-required flag, and the main
' form is told only after a commit.
Option Strict Off
Option Explicit On

Imports Nortavio.Common
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipSearch
Imports VoipShell


Partial Friend Class frmInputs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Clicking the info icon either offers to switch off VOX on the conflicting channel or just
    ''' shows the icon's tool tip. The offer appears only when a device type is set, a conflict
    ''' channel is recorded, the device has per-channel VOX and EnforceVoxAudioToggle holds for the
    ''' config style.
    ''' </summary>
    Private Sub pbVOXInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbVOXInfo.Click

        Dim sMessage As String = ""
        Dim bSuccess As Boolean
        Dim bShowToolTip As Boolean
        Dim sErrMsg As String = ""

        Try

            ' Only the confirmation path clears this, so answering No still suppresses the tool
            ' tip for that click.
            bShowToolTip = True

            ' A conflict channel of -1 means no conflict; after a successful disable,
            ' SetVOXInfoState(False, -1) puts it back to that value.
            If m_DevType >= 0 And m_VoxConflictChannel <> -1 Then
                If DEVINFO(m_DevType).HasChannelVOX And DeviceInfo.EnforceVoxAudioToggle(m_ConfigStyle) Then
                    bShowToolTip = False
                    ' The channel is stored zero-based but shown one-based, e.g. a stored 2 reads
                    ' "channel 3".
                    sMessage = "Disable VOX Activation on channel " & (m_VoxConflictChannel + 1) & "?"
                    If MsgBox(sMessage, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "Disable VOX") = MsgBoxResult.Yes Then
                        Try
                            bSuccess = True
                            Me.Cursor = Cursors.WaitCursor
                            ' The VOX change and the box's update-required flag are written in one
                            ' transaction, so a failure in either rolls back both and neither is
                            ' kept on its own.
                            If Not dbAccess.Transaction_Begin(sErrMsg) Then
                                bSuccess = False
                            Else
                                If bSuccess Then
                                    If Not dbAccess.Channels_SetVOX(m_MacNum, m_VoxConflictChannel, False) Then bSuccess = False
                                End If

                                If bSuccess Then
                                    If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then bSuccess = False
                                End If

                                If Not bSuccess Then
                                    dbAccess.Transaction_Rollback()
                                Else
                                    If Not dbAccess.Transaction_Commit() Then
                                        bSuccess = False
                                    Else
                                        ' The icon state and the main form are changed only after
                                        ' a successful commit, so the display never shows a change
                                        ' that was rolled back.
                                        SetVOXInfoState(False, -1)
                                        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                    End If
                                End If
                            End If

                        Catch ex As Exception
                            bSuccess = False
                            ' rollback the current transaction
                            dbAccess.Transaction_Rollback(sErrMsg)
                            Trace.WriteLine(ex.ToString)
                        Finally
                            Me.Cursor = Cursors.Default
                            If Not bSuccess Then
                                sMessage = "VOX Activation could not be disabled at this time."
                                MsgBox(sMessage, MsgBoxStyle.Exclamation, "Data Error")
                            End If
                        End Try
                    End If
                End If
            End If

            If bShowToolTip Then
                ' Shows the stored tool tip at once on click, without waiting for a hover; an
                ' empty tip shows nothing.
                sMessage = Me.ToolTip1.GetToolTip(pbVOXInfo)
                If sMessage IsNot Nothing AndAlso sMessage.Length > 0 Then
                    Me.ToolTip1.Show(sMessage, pbVOXInfo)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Shared digit filter for the numeric boxes. A key is rejected when the filter leaves KeyAscii
    ''' at zero, and setting Handled keeps that character out of the control.
    ''' </summary>
    Private Sub NumBoxKeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDestCode.KeyPress, txtValSec.KeyPress, txtValAuto.KeyPress, cboValSec.KeyPress, cboValAuto.KeyPress, txtSecs.KeyPress, txtMins.KeyPress, txtHours.KeyPress
        'Validate input in numerical only fields

        Try

            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' An exception in the filter also rejects the key, so unchecked characters are never
            ' let through.
            e.Handled = True
        End Try

    End Sub

    ''' <summary>
    ''' Sends clicks to the focus handler, so both clicking and tabbing select the whole value, and
    ''' typing replaces it instead of running into MaxLength 2.
    ''' </summary>
    Private Sub TextBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHours.Click, txtSecs.Click, txtMins.Click
        ' Select all text in the narrow textboxes when clicked

        Try
            TextBox_GotFocus(sender, e)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub TextBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHours.GotFocus, txtSecs.GotFocus, txtMins.GotFocus
        ' Select all text in the narrow textboxes when they are tabbed into

        Dim txtBox As System.Windows.Forms.TextBox

        Try

            ' The cast assumes the sender is a TextBox, which holds for every control in the
            ' Handles list.
            txtBox = CType(sender, System.Windows.Forms.TextBox)
            txtBox.SelectionStart = 0
            txtBox.SelectionLength = txtBox.Text.Length

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' The name and syslog message boxes share the tool-string filter; a zeroed key code rejects
    ''' the character, as in NumBoxKeyPress.
    ''' </summary>
    Private Sub TextBoxKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtName.KeyPress, txtSyslogMsg.KeyPress
        'Validate input in textbox

        Try

            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_ToolString_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try

    End Sub

    ''' <summary>
    ''' One handler marks the form changed for every edited control. The m_IgnoreClicks check stops
    ''' records loaded by code from looking like user edits.
    ''' </summary>
    Private Sub SetInfoChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtName.TextChanged, txtDestCode.TextChanged, txtSyslogMsg.TextChanged, txtValSec.TextChanged, txtValAuto.TextChanged, cboValSec.TextChanged, cboValAuto.TextChanged, txtSIPSec.TextChanged, txtSIPAuto.TextChanged, txtSIPFwdRequest.TextChanged, cboType.SelectedIndexChanged, cboChannel.SelectedIndexChanged, cboSendState.SelectedIndexChanged, cboPriority.SelectedIndexChanged, chkGroupHandshake.CheckedChanged, txtSMAddress.TextChanged, txtSMPlaylist.TextChanged, txtSMToken.TextChanged, chkSMValidate.CheckedChanged, cboResendInterval.SelectedIndexChanged, cboAccessLevel.SelectedIndexChanged, cboAccessNight.SelectedIndexChanged, chkAllowCancel.CheckedChanged, cboSIPActiveTime.SelectedIndexChanged, cboVPHActiveTime.SelectedIndexChanged, cboBaseActiveTime.SelectedIndexChanged, cboStrobeGroup.SelectedIndexChanged, dpStrobeDuration.DurationChanged, cboDeactivateMode.SelectedIndexChanged, cboCtlMode.SelectedIndexChanged, chkSuperInputBase.CheckedChanged, chkSuperInputLocal.CheckedChanged, dpValidityDelayStnd.DurationChanged, dpValidityDelay848.DurationChanged, dpBootDelay.DurationChanged, chkIgnoreBoot.CheckedChanged, dpDNDDuration.DurationChanged, dpDNDNotify.DurationChanged, cboDNDPriority.SelectedIndexChanged
        ' Set Update Required Cursor if changed

        Try
            If m_IgnoreClicks Then Exit Sub
            SetChangedState(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' SIP destination boxes pass True to Allow_SIP_Chars_Only and reject a key the same way as the
    ''' other filters.
    ''' </summary>
    Private Sub SIPAddr_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSIPAuto.KeyPress, txtSIPSec.KeyPress, txtSIPFwdRequest.KeyPress

        Try
            'Validate input in numerical only fields for IP boxes

            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_SIP_Chars_Only(KeyAscii, True)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try

    End Sub

    ''' <summary>
    ''' A non-digit value becomes "0" and a value over MAX_HOURS is clamped. Exactly MAX_HOURS
    ''' zeroes minutes and seconds so the total never passes MAX_HOURS:00:00. With MAX_HOURS 18,
    ''' typing 25 sets "18", which fires this handler again and takes the equal branch.
    ''' </summary>
    Private Sub txtHours_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHours.TextChanged
        ' Validate number in Hours textbox

        Dim sSource As String
        Dim lTempVal As Integer

        Try

            ' The changed state is set before any correction, so a value rewritten by this handler
            ' still counts as an edit.
            If Not m_IgnoreClicks Then
                SetChangedState(True)
            End If

            sSource = txtHours.Text
            ' An empty box is left empty so the user can clear it before typing.
            If Len(sSource) > 0 Then
                If Not AllDigits(sSource) Then
                    txtHours.Text = "0"
                Else
                    lTempVal = Val(sSource)
                    If lTempVal > MAX_HOURS Then
                        txtHours.Text = CStr(MAX_HOURS)
                    ElseIf lTempVal = MAX_HOURS Then
                        txtMins.Text = "0"
                        txtSecs.Text = "0"
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Minutes are forced to 0 at the hour cap. Otherwise a value over 59 keeps its remainder and
    ''' carries one hour, e.g. 75 becomes 15 with hours plus one. Writing Text fires this handler
    ''' again with the smaller value, which passes unchanged.
    ''' </summary>
    Private Sub txtMins_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMins.TextChanged
        ' Validate number in Mins textbox

        Dim sSource As String
        Dim lTempVal As Integer

        Try

            If Not m_IgnoreClicks Then
                SetChangedState(True)
            End If

            ' Val returns 0 for an empty or non-numeric hours box, so the cap check never fails on
            ' missing text.
            If Val(txtHours.Text) >= MAX_HOURS Then
                txtMins.Text = "0"
                Exit Sub
            End If

            sSource = txtMins.Text
            If Len(sSource) > 0 Then
                If Not AllDigits(sSource) Then
                    txtMins.Text = "0"
                Else
                    lTempVal = Val(sSource)
                    If lTempVal > 59 Then
                        lTempVal = lTempVal Mod 60
                        txtMins.Text = CStr(lTempVal)
                        ' The carry goes through txtHours_TextChanged. From 17 hours with
                        ' MAX_HOURS 18 it reaches 18, and that handler then zeroes minutes and
                        ' seconds.
                        txtHours.Text = CStr(Val(txtHours.Text) + 1)
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Seconds use the same cap and carry rule as minutes and can cascade. At 17:59 with 75 typed,
    ''' seconds become 15 and minutes 60. The minutes handler then gives 0 and hours 18, and the
    ''' hours handler zeroes both, giving 18:00:00.
    ''' </summary>
    Private Sub txtSecs_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSecs.TextChanged
        ' Validate number in Secs textbox

        Dim sSource As String
        Dim lTempVal As Integer

        Try

            If Not m_IgnoreClicks Then
                SetChangedState(True)
            End If

            If Val(txtHours.Text) >= MAX_HOURS Then
                txtSecs.Text = "0"
                Exit Sub
            End If

            sSource = txtSecs.Text
            If Len(sSource) > 0 Then

                If Not AllDigits(sSource) Then
                    txtSecs.Text = "0"
                Else
                    lTempVal = Val(sSource)
                    If lTempVal > 59 Then
                        lTempVal = lTempVal Mod 60
                        txtSecs.Text = CStr(lTempVal)
                        txtMins.Text = CStr(Val(txtMins.Text) + 1)
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Host name filter for the address box, called with the flags True and False; a zeroed key
    ''' code rejects the character.
    ''' </summary>
    Private Sub txtSMAddress_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSMAddress.KeyPress
        'Validate input in textbox

        Try

            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_HostNameChars_Only(KeyAscii, True, False)
            If KeyAscii = 0 Then
                e.Handled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try

    End Sub

    ''' <summary>
    ''' Stops Enter and Space at KeyDown. SuppressKeyPress means no KeyPress follows, so the
    ''' character never reaches the box.
    ''' </summary>
    Private Sub txtSMToken_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSMToken.KeyDown
        ' text shouldn't contain spaces because they will be stripped anyhow

        Try
            If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Space Then
                e.SuppressKeyPress = True
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Ignore-on-boot is offered only when the device supports it, the 848 value set is not in use,
    ''' and the selected input function allows it. An exception returns False.
    ''' </summary>
    Private Function AllowIgnoreBoot(ByVal InputFunction As Integer) As Boolean

        Dim bResult As Boolean

        Try

            If m_HasIgnoreBoot And (Not m_Use848Values) Then
                If DeviceInfo.InputFuncAllowsIgnoreBoot(InputFunction) Then bResult = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return bResult

    End Function

    ''' <summary>
    ''' The SIP forward request needs both device flags and must also be allowed for this function
    ''' under the current config style.
    ''' </summary>
    Private Function AllowSIPFwdRequest(ByVal InputFunction As Integer) As Boolean

        Dim bResult As Boolean

        Try

            If m_HasSIPFwdRequest And m_HasSIPSettings Then
                If DeviceInfo.InputFuncAllowsSIPFwdRequest(m_ConfigStyle, InputFunction) Then bResult = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return bResult

    End Function

    ''' <summary>
    ''' The standard validity delay is allowed only when the 848 value set is off and the function
    ''' supports a validity delay.
    ''' </summary>
    Private Function AllowValidityDelayStnd(ByVal InputFunction As Integer) As Boolean

        Dim bResult As Boolean

        Try

            If m_HasValidityDelay And (Not m_Use848Values) Then
                If DeviceInfo.InputFuncAllowsValidityDelay(InputFunction) Then bResult = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return bResult

    End Function

    ''' <summary>
    ''' A save the user cancelled is not treated as an error. The message appears only for a failure
    ''' without cancellation, and the result is passed back either way.
    ''' </summary>
    Private Function ApplyChanges() As Boolean
        'Get Values from form and check if success

        Dim bCanceled As Boolean
        Dim bSuccess As Boolean

        Try

            bSuccess = SaveData(bCanceled)
            If Not bSuccess And Not bCanceled Then
                MsgBox("The data for the current input could not be saved.", MsgBoxStyle.Exclamation, "Data Error")
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return bSuccess

    End Function

    ''' <summary>
    ''' Loads the stored input or, when none can be read, builds a default record with the device's
    ''' default function. Enabling restores auto-link from that default function, and disabling just
    ''' clears the flag. The record and the box's update-required flag go in one transaction, and
    ''' the result is the commit's result.
    ''' </summary>
    Private Function ChangeAutoLinkState(ByVal NewState As Boolean) As Boolean

        Dim bSuccess As Boolean
        Dim bSuccess1 As Boolean
        Dim sErrMsg As String = ""
        Dim nDefInputFunc As Integer
        Dim InpRecToTest As dbInput = Nothing

        Try

            bSuccess = False
            bSuccess1 = True

            Me.Cursor = Cursors.WaitCursor

            nDefInputFunc = DEVINFO(m_DevType).InputFuncDefault
            ' A failed read is treated as "no record yet", so the edit goes through Inputs_AddEdit
            ' with a new record.
            If Not dbAccess.Inputs_GetItem(InpRecToTest, m_MacNum, m_BaseIndex, m_InputNum) Then
                'set up a blank input record
                InpRecToTest = New dbInput
                InitDefaults(InpRecToTest, nDefInputFunc)

                ' set defaults
                InpRecToTest.MacNum = m_MacNum
                InpRecToTest.BaseIndex = m_BaseIndex
                InpRecToTest.InputNum = m_InputNum
                ' The channel comes from the base index or the input number, depending on the
                ' config style, as in GetDefaultChannelNum.
                If UseChannelFromBase(m_ConfigStyle) Then
                    InpRecToTest.Channel = m_BaseIndex
                Else
                    InpRecToTest.Channel = m_InputNum
                End If
            End If

            If NewState Then
                InpRecToTest.RestoreAutoLink(nDefInputFunc)
            Else
                InpRecToTest.AutoLink = False
            End If

            If Not dbAccess.Transaction_Begin(sErrMsg) Then
                bSuccess1 = False
            Else
                If bSuccess1 Then
                    If Not dbAccess.Inputs_AddEdit(InpRecToTest) Then bSuccess1 = False
                End If

                If bSuccess1 Then
                    If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then bSuccess1 = False
                End If

                If Not bSuccess1 Then
                    dbAccess.Transaction_Rollback()
                Else
                    ' bSuccess is set only by the commit, so any earlier failure returns False and
                    ' leaves the main form untouched.
                    bSuccess = dbAccess.Transaction_Commit()
                    If bSuccess Then
                        frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                    End If
                End If
            End If

            Return bSuccess

        Catch ex As Exception
            ' rollback the current transaction
            dbAccess.Transaction_Rollback(sErrMsg)
            Trace.WriteLine(ex.ToString)
            Return bSuccess
        Finally
            ' Runs after either Return, so the wait cursor is cleared on success, failure and
            ' exception.
            Me.Cursor = Cursors.Default
        End Try

    End Function

    Private Function FillPriorityLists() As Boolean
        ' Initialize ComboBoxes for Entry choices

        Try

            ' Fills the DND priority list with 0 to 99 and selects 0. EndUpdate is in Finally so
            ' redrawing resumes even if filling fails.
            cboDNDPriority.BeginUpdate()
            cboDNDPriority.Items.Clear()
            For I As Integer = 0 To 99
                cboDNDPriority.Items.Add(I)
            Next
            cboDNDPriority.SelectedIndex = 0

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            cboDNDPriority.EndUpdate()
        End Try

    End Function

    ''' <summary>
    ''' Returns Nothing unless serial cards are in use, the card table exists and it has this card
    ''' number. The key is checked first, so a missing card gives Nothing instead of a failed
    ''' lookup.
    ''' </summary>
    Private Function GetCardItem(ByVal CardNum As Integer) As VCSDevice.CardItem

        Try
            Dim CardItem As VCSDevice.CardItem = Nothing
            If m_HasSerialCards AndAlso Not m_CardInfo Is Nothing AndAlso m_CardInfo.ContainsKey(CardNum) Then
                CardItem = m_CardInfo(CardNum)
            End If

            Return CardItem
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Nothing
        End Try
    End Function

    Private Function GetDefaultChannelNum() As Integer
        ' Overload used for input records, with the base-record choice off.
        Return GetDefaultChannelNum(False)
    End Function

    ''' <summary>
    ''' With serial cards the input number is used with no range check. Otherwise the base index is
    ''' used for base records or base-mapped config styles, and the input number in all other cases.
    ''' Any result at or above m_NumChannels falls back to 0, e.g. input 10 with 8 channels gives
    ''' channel 0.
    ''' </summary>
    Private Function GetDefaultChannelNum(ForBaseRec As Boolean) As Integer

        Try

            'assume first channel is default
            Dim nDefChannel As Integer = 0

            If m_HasSerialCards Then
                nDefChannel = m_InputNum
            Else
                If ForBaseRec OrElse UseChannelFromBase(m_ConfigStyle) Then
                    nDefChannel = m_BaseIndex
                Else
                    nDefChannel = m_InputNum
                End If

                If nDefChannel >= m_NumChannels Then nDefChannel = 0
            End If
            Return nDefChannel

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' The channel list is used only when channels are not tied to the base, the function takes a
    ''' channel and an item is selected. Without serial cards, a selection at or above m_NumChannels
    ''' falls back to the default. Any other case returns the default channel.
    ''' </summary>
    Private Function GetInputChannelNum(InputFunction As Integer) As Integer

        Try

            Dim nDefChannel As Integer = GetDefaultChannelNum()
            Dim nChannel As Integer = nDefChannel

            If Not UseChannelFromBase(m_ConfigStyle) _
            AndAlso DeviceInfo.InputFuncAllowsChannel(InputFunction) _
            AndAlso Not cboChannel.SelectedItem Is Nothing Then
                nChannel = CType(cboChannel.SelectedItem, clsItemForList).ItemVal
                If Not m_HasSerialCards AndAlso (nChannel >= m_NumChannels) Then nChannel = nDefChannel
            End If
            Return nChannel

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return 0
        End Try

    End Function

    Private Function GetSelectedFunction() As Integer

        Try
            ' NotActive stands for no selection, so callers still get a value before the list
            ' is filled.
            Dim nFunction As Integer = InputFuncsStnd.NotActive
            If cboFunction.SelectedIndex >= 0 Then
                nFunction = CType(cboFunction.SelectedItem, clsItemForList).ItemVal
            End If
            Return nFunction
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return InputFuncsStnd.NotActive
        End Try

    End Function

    ''' <summary>
    ''' Decides whether the user may move to another input. It saves the current one first; a user
    ''' cancel blocks the move. A failed save asks, with No as the default button, and an exception
    ''' blocks the move. While m_IgnoreClicks is set, no save is tried.
    ''' </summary>
    Private Function HandleItemSwitched() As Boolean

        Dim bSuccess As Boolean
        Dim bCanceled As Boolean

        Try

            bSuccess = True
            If Not m_IgnoreClicks Then
                If Not SaveData(bCanceled) Then
                    If bCanceled Then
                        bSuccess = False
                    Else
                        bSuccess = (MsgBox("The data for the current input could not be saved.  Do you want to continue?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Data Error") = MsgBoxResult.Yes)
                    End If
                End If
            End If

            Return bSuccess

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' -1 in the card and base fields means nothing is selected; a valid base needs both fields
    ''' set.
    ''' </summary>
    Private Function HaveValidBase() As Boolean

        Try
            ' returns true if there Is at least a base selected
            Dim bHaveBase As Boolean = False

            If m_LastCardNum > -1 And m_BaseIndex > -1 Then
                bHaveBase = True
            End If

            Return bHaveBase

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Adds the input number to the HaveValidBase checks, so a valid input implies a valid base.
    ''' </summary>
    Private Function HaveValidInput() As Boolean

        Try
            ' returns true if there's at least an Input selected
            Dim bHaveInput As Boolean = False

            If m_LastCardNum > -1 And m_BaseIndex > -1 AndAlso m_InputNum > -1 Then
                bHaveInput = True
            End If

            Return bHaveInput

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Hides the card, config, main and button panels. It returns True unless setting visibility
    ''' throws.
    ''' </summary>
    Private Function HideAllControls() As Boolean
        'set all panels invisible

        Try
            Dim bResult As Boolean

            PanelCard.Visible = False
            PanelConfig.Visible = False
            PanelMain.Visible = False
            PanelButtons.Visible = False

            bResult = True
            Return bResult

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The main automatic destination comes from the lookup combo's item value when lookup is on,
    ''' and from the typed text otherwise. There is no Try here, so exceptions reach the caller.
    ''' </summary>
    Private Function GetAutoDestination() As String

        Dim sDest As String

        If m_HasAutoDestLookup Then
            sDest = cboValAuto.GetItemValue()
        Else
            sDest = txtValAuto.Text
        End If

        Return sDest

    End Function

    ''' <summary>
    ''' Same source choice as GetAutoDestination, but for the secondary destination controls.
    ''' </summary>
    Private Function GetSecAutoDestination() As String

        Dim sDest As String

        If m_HasAutoDestLookup Then
            sDest = cboValSec.GetItemValue()
        Else
            sDest = txtValSec.Text
        End If

        Return sDest

    End Function

    ''' <summary>
    ''' Sets up lists, limits and tool tips once. The result is set through the function name. A
    ''' failed priority-list fill makes the result False but setup carries on; an exception stops
    ''' setup and returns False.
    ''' </summary>
    Private Function InitBaseControls() As Boolean

        Try
            InitBaseControls = True

            ' ToolTip delays are in milliseconds: tips appear after 0.1 s and stay up for 15 s.
            ToolTip1.InitialDelay = 100
            ToolTip1.AutoPopDelay = 15000

            lblGroups.Text = "Audio Groups ( " & 5 & " max ):"

            ' fill priority lists (mid and high only)
            If Not FillPriorityLists() Then
                InitBaseControls = False
            End If

            'set maximum interval (user option in hours)
            MAX_HOURS = 18
            ' Guards the divisor-free cap against a non-positive value; the time-box handlers read
            ' MAX_HOURS as their upper limit.
            If MAX_HOURS <= 0 Then MAX_HOURS = 1
            lblMaxResendCheck.Text = "( " & MAX_HOURS & " hours max )"

            ' Two characters keep typed values at 99 or less, so one correction carries at most
            ' one unit, e.g. 99 minutes becomes 39 plus one hour.
            txtHours.MaxLength = 2
            txtMins.MaxLength = 2
            txtSecs.MaxLength = 2

            cboAccessLevel.Items.Clear()
            cboAccessLevel.Items.Add(New clsItemForList(AccessLevels.Normal, DeviceInfo.GetAccessLevelDesc(AccessLevels.Normal)))
            cboAccessLevel.Items.Add(New clsItemForList(AccessLevels.Emergency, DeviceInfo.GetAccessLevelDesc(AccessLevels.Emergency)))
            cboAccessLevel.Items.Add(New clsItemForList(AccessLevels.NormalEmerg, DeviceInfo.GetAccessLevelDesc(AccessLevels.NormalEmerg)))
            cboAccessLevel.Items.Add(New clsItemForList(AccessLevels.Ignore, DeviceInfo.GetAccessLevelDesc(AccessLevels.Ignore)))
            cboAccessLevel.SelectedIndex = 0

            cboAccessNight.Items.Clear()
            cboAccessNight.Items.Add(New clsItemForList(AccessLevels.Normal, DeviceInfo.GetAccessLevelDesc(AccessLevels.Normal)))
            cboAccessNight.Items.Add(New clsItemForList(AccessLevels.Emergency, DeviceInfo.GetAccessLevelDesc(AccessLevels.Emergency)))
            cboAccessNight.Items.Add(New clsItemForList(AccessLevels.NormalEmerg, DeviceInfo.GetAccessLevelDesc(AccessLevels.NormalEmerg)))
            cboAccessNight.Items.Add(New clsItemForList(AccessLevels.Ignore, DeviceInfo.GetAccessLevelDesc(AccessLevels.Ignore)))
            cboAccessNight.SelectedIndex = 0

            cboType.Items.Clear()
            ' Item values 0 and 1 are what the list stores, with the text only for display.
            cboType.Items.Add(New clsItemForList(0, "Open"))
            cboType.Items.Add(New clsItemForList(1, "Closed"))
            cboType.SelectedIndex = 0

            cboPriority.Items.Clear()
            ' Priorities are kept as the string keys LO, MED and HI, not as numbers.
            cboPriority.Items.Add(New clsItemForStrList("LO", "Low"))
            cboPriority.Items.Add(New clsItemForStrList("MED", "Medium"))
            cboPriority.Items.Add(New clsItemForStrList("HI", "High"))
            cboPriority.SelectedIndex = 0

            cboSMProtocol.Items.Clear()
            cboSMProtocol.Items.Add(New clsItemForList(0, "HTTP"))
            cboSMProtocol.Items.Add(New clsItemForList(1, "HTTPS"))
            cboSMProtocol.SelectedIndex = 0

            'DND Duration (1 to 1440 minutes (1 day))
            dpDNDDuration.ShowHours = False
            dpDNDDuration.MinValue = 1
            dpDNDDuration.MaxValue = 1440
            ' Each duration tool tip is built from the picker's own MaxDurationString, so the text
            ' follows the MaxValue set just above.
            Dim sToolTip As String = "Max value is " & dpDNDDuration.MaxDurationString
            dpDNDDuration.SetAllToolTips(ToolTip1, sToolTip)
            ToolTip1.SetToolTip(chkDNDDuration, sToolTip)

            'DND Notify Period (1 to 1440 minutes (1 day))
            dpDNDNotify.ShowHours = False
            dpDNDNotify.MinValue = 1
            dpDNDNotify.MaxValue = 1440
            sToolTip = "Max value is " & dpDNDNotify.MaxDurationString
            dpDNDNotify.SetAllToolTips(ToolTip1, sToolTip)
            ToolTip1.SetToolTip(chkDNDNotify, sToolTip)

            'StrobeDuration
            dpStrobeDuration.ShowHours = True
            dpStrobeDuration.MinValue = 1
            ' The strobe limit is in seconds, and ShowHours is on because values reach a full day.
            dpStrobeDuration.MaxValue = 86400 'one day
            sToolTip = "Max value is " & dpStrobeDuration.MaxDurationString
            dpStrobeDuration.SetAllToolTips(ToolTip1, sToolTip)
            ToolTip1.SetToolTip(lblStrobeDuration, sToolTip)

            'BootDelay (in seconds) 
            dpBootDelay.ShowHours = False
            dpBootDelay.MinValue = 0
            dpBootDelay.MaxValue = 300
            sToolTip = "Max value is " & dpBootDelay.MaxDurationString
            dpBootDelay.SetAllToolTips(ToolTip1, sToolTip)

            sToolTip = "Delays input state detection during boot-up for the entered duration."
            ToolTip1.SetToolTip(chkBootDelay, sToolTip)

            'Validity Delay (in seconds) 
            dpValidityDelay848.ShowHours = False
            dpValidityDelay848.MinValue = 0
            dpValidityDelay848.MaxValue = 30
            dpValidityDelayStnd.ShowHours = False
            dpValidityDelayStnd.MinValue = 0
            dpValidityDelayStnd.MaxValue = 30

            sToolTip = "Max value is " & dpValidityDelay848.MaxDurationString
            dpValidityDelay848.SetAllToolTips(ToolTip1, sToolTip)
            sToolTip = "Max value is " & dpValidityDelayStnd.MaxDurationString
            dpValidityDelayStnd.SetAllToolTips(ToolTip1, sToolTip)

            sToolTip = "Delays input state detection when activation occurs once boot-up has been completed." & vbNewLine &
                "If the input is deactivated before the delay expires, the activation will be aborted."
            ToolTip1.SetToolTip(chkValidityDelay848, sToolTip)
            ToolTip1.SetToolTip(chkValidityDelayStnd, sToolTip)

            sToolTip = "If the input is already activated during boot-up, it will be ignored until it is deactivated."
            ToolTip1.SetToolTip(chkIgnoreBoot, sToolTip)

            txtName.MaxLength = 30
            ' Destination code boxes, including both lookup combos, share CURRENT_CODE_LENGTH, so
            ' typed and looked-up codes have the same length limit.
            txtDestCode.MaxLength = CURRENT_CODE_LENGTH
            txtSyslogMsg.MaxLength = 40
            txtValAuto.MaxLength = CURRENT_CODE_LENGTH
            txtValSec.MaxLength = CURRENT_CODE_LENGTH
            txtSIPAuto.MaxLength = 64
            txtSIPSec.MaxLength = 64
            cboValAuto.MaxLength = CURRENT_CODE_LENGTH
            cboValSec.MaxLength = CURRENT_CODE_LENGTH
            txtSIPFwdRequest.MaxLength = 64
            txtSMAddress.MaxLength = 63
            txtSMPlaylist.MaxLength = 30
            txtSMToken.MaxLength = 231

            Dim sWarningMsg As String
            sWarningMsg = "The selected group does not contain any members."
            ToolTip1.SetToolTip(pbControlWarn, sWarningMsg)
            ' The VOX tool tip names the standard-style function with value 0. pbVOXInfo_Click
            ' shows this text when there is no VOX conflict to resolve.
            Dim sFunct As String = DeviceInfo.GetInputFunctionDesc(InputStyles.Standard, 0)
            sWarningMsg = "When the input function is set to " & sFunct & ", " & vbNewLine & "VOX Activation should be disabled on the mapped channel."
            ToolTip1.SetToolTip(pbVOXInfo, sWarningMsg)

            sToolTip = "When Input is Activated by a SIP Phone, it remains Activated for this duration."
            ToolTip1.SetToolTip(lblSIPActiveTime, sToolTip)
            ToolTip1.SetToolTip(cboSIPActiveTime, sToolTip)
            sToolTip = "When Input is Activated by a VIP Phone, it remains Activated for this duration."
            ToolTip1.SetToolTip(lblVPHActiveTime, sToolTip)
            ToolTip1.SetToolTip(cboVPHActiveTime, sToolTip)
            sToolTip = "When Input is self-activated, it remains Activated for this duration."
            ToolTip1.SetToolTip(lblBaseActiveTime, sToolTip)
            ToolTip1.SetToolTip(cboBaseActiveTime, sToolTip)

        Catch ex As Exception
            ' Reports failure for any exception, even if the priority list was filled; controls
            ' set before the exception stay as they are.
            InitBaseControls = False
            Trace.WriteLine(ex.ToString)
        End Try

    End Function

End Class
