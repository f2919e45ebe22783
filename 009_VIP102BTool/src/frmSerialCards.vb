' Edits which serial card type is programmed in each card slot of one device, identified by
' MacNum, through a grid with one row per slot showing the programmed type (an editable combo),
' the detected type and a status. On load the grid columns are built, SetupForDevice creates the
' combo choices and rows for the device, and LoadData fills each row from the stored serial card
' records. Edits mark the form changed through SetChangedState, which enables Apply and Cancel;
' Cancel reloads from the database, while Apply runs SaveData, which writes each slot whose type
' differs from the stored one. For each such slot it calls InitCardResources, which trims or
' removes the slot's dependent programming and creates channel and input records, inside its own
' transaction nested in a multi-transaction. m_IgnoreClicks is held True while code fills controls
' so those fills are not counted as user changes.
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.VCSDevice
Imports Nortavio.Common

''' <summary>
''' Shared state: m_InfoChanged and m_CardsChanged are set only through SetChangedState and must
''' both be True for SaveData to process grid rows. m_DevType, m_NumCardSlots, m_ValidTypes and
''' m_DefComboItems are rebuilt together by SetupForDevice and read by LoadData, cmdMatch_Click and
''' the save path.
''' </summary>
Friend Class frmSerialCards

    'NOTE:  Headers spanning two rows cause scrunching when displayed at 125% zoom.

    Private Class TypeItem
        Public Sub New()
            Me.CardType = 0
            Me.Description = ""
        End Sub
        Public Property CardType() As Integer
        Public Property Description() As String
    End Class

    ''' <summary>
    ''' Records a channel that InitChannelRecs inserted or reset to defaults. SaveData gathers these
    ''' across all slots for PerformAutoNumber, where ChannelNum picks the dial code and HasInput
    ''' decides whether the channel caller ID flag is set.
    ''' </summary>
    Private Class ChannelItem
        Public Sub New()
            Me.ChannelNum = 0
            Me.HasInput = False
        End Sub
        Public Property ChannelNum() As Integer
        Public Property HasInput() As Boolean
    End Class

    ''' <summary>
    ''' These indexes must match the order in which SetupGridColumns adds the columns: card number,
    ''' programmed type, detected type, status.
    ''' </summary>
    Private Const ColCard As Integer = 0                    'Card number
    Private Const ColType As Integer = 1                    'Programmed
    Private Const ColDetect As Integer = 2                  'Detected
    Private Const ColStatus As Integer = 3                  'Status

    ''' <summary>
    ''' Serves both as the combo description for card type 0 and as the Detected cell text when
    ''' nothing has been detected, so an empty slot reads the same in both columns.
    ''' </summary>
    Private Const NONE_TEXT As String = "---"              'string to show when specifying None
    ''' <summary>
    ''' Governs whether the auto-number type controls are shown in InitAutoNumList and whether
    ''' PerformAutoNumber does anything; while it is False, PerformAutoNumber returns True without
    ''' assigning any codes.
    ''' </summary>
    Private Const ALLOW_AUTO_NUM As Boolean = False         'temporary

    ''' <summary>
    ''' AdjustCurrentFactor is fed from ScaleControl; the scaler then sets the minimum width of the
    ''' Card column and the choice between large and small button images.
    ''' </summary>
    Private m_Scaler As New GuiScaler    'Used to scale inputs if required
    Private m_MacNum As String = ""      'Which VIP?
    ''' <summary>
    ''' SetupForDevice sets this to -1 until the box record is read. LoadData checks for a
    ''' non-negative value before indexing DEVINFO with it.
    ''' </summary>
    Private m_DevType As Integer = 0     'Zero-based index of device type (< 0 indicates unknown model)
    Private m_FeatSet As FeatureSet      'Holds features for this device
    Private m_VersObj As Version         'Device version for this device
    ''' <summary>
    ''' Number of grid rows built by SetupForDevice; SaveData fails any row whose Card number lies
    ''' outside 1 to this value.
    ''' </summary>
    Private m_NumCardSlots As Integer = 0 'How many serial card slots are available?

    ''' <summary>
    ''' m_InfoChanged covers any edit, including the auto-number controls; m_CardsChanged is set
    ''' only by grid edits and Match, and SaveData writes card records only when it is set.
    ''' </summary>
    Private m_InfoChanged As Boolean     'Used to track changes to information
    Private m_CardsChanged As Boolean    'Have any cards actually changed
    Private m_IgnoreClicks As Boolean    'Used to ignore click events when unneeded
    ''' <summary>
    ''' Holds type 0 plus every device card type offered in the combo except 0 and 1. LoadData uses
    ''' it to flag stored types the combo cannot show, and cmdMatch_Click copies only detected types
    ''' found in it.
    ''' </summary>
    Private m_ValidTypes As HashSet(Of Integer) = Nothing  'Dictionary to track valid card types
    ''' <summary>
    ''' Captured from the combo column at the end of SetupForDevice. LoadData compares each cell's
    ''' item count with it to restore the column list after an unknown type has been added to a
    ''' single cell.
    ''' </summary>
    Private m_DefComboItems As DataGridViewComboBoxCell.ObjectCollection = Nothing  'to clear combo items

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Called by Windows Forms when the form is scaled. The base call runs first so the controls
    ''' are laid out at the new size; the factor is then passed to the scaler so the button images
    ''' match it. Errors are only traced so a scaling problem cannot stop the form.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)

            Me.m_Scaler.AdjustCurrentFactor(factor)
            Me.SetupButtonImages()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The order matters: the auto-number combo is filled first, then the grid columns are created,
    ''' because LoadData(True) calls SetupForDevice, which needs the ColType combo column and fills
    ''' rows. m_IgnoreClicks is True throughout, so events raised by these fills, such as selecting
    ''' index 0 in the auto-number combo, do not mark changes. The Finally block clears the changed
    ''' state, so Apply and Cancel start disabled even if loading fails.
    ''' </summary>
    Private Sub frmSerialCards_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.m_IgnoreClicks = True

            ' Keeping settings makes InitCardResources keep existing channel, input, hunt group,
            ' code list and group settings wherever the new card type can still use them, instead
            ' of resetting whole slots.
            Me.chkKeepSettings.Checked = True

            Me.InitAutoNumList()
            Me.SetupGridColumns()
            Me.LoadData(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        Finally
            Me.SetChangedState(False)

            Me.m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' Must be set before the form loads, because Load reads the box, features and cards for this
    ''' value. When it is empty, LoadData skips the database reads and SaveData fails without
    ''' writing anything.
    ''' </summary>
    Public Property MacNum() As String
        Get
            Return Me.m_MacNum
        End Get

        Set(ByVal value As String)
            Me.m_MacNum = value
        End Set
    End Property

    ''' <summary>
    ''' SaveData is called with NotifyOnly False so it actually writes. Its MsgShown result lands in
    ''' AnySaved, and a message is shown here only when SaveData has not already shown one. A
    ''' successful save warns only when auto dial codes were incomplete; a failed save always warns
    ''' and adds the dial code note when needed.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Dim AnySaved As Boolean
        Dim AutoCodeError As Boolean
        Dim Msg As String

        Try
            'process changes

            If (Me.SaveData(False, AnySaved, AutoCodeError)) Then
                'all changes saved if and applicable

                If (Not AnySaved) Then
                    'no message shown yet

                    If (AutoCodeError) Then
                        Msg = "Changes to the card configuration were saved, but dial code assignments may be incomplete for some new channels."

                        MsgBox(Msg, MsgBoxStyle.Exclamation, "Programming Incomplete")
                    End If
                End If

            Else
                'errors uncovered in data
                If (Not AnySaved) Then
                    Msg = "Changes could not be saved for all cards on this device."

                    If (AutoCodeError) Then
                        Msg &= "  Dial code assignments may also be incomplete for some new channels."
                    End If

                    MsgBox(Msg, MsgBoxStyle.Exclamation, "Data Error")
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Discards edits by reloading every row from the database. False keeps the existing rows and
    ''' combo list instead of rebuilding them for the device; LoadData clears the changed state when
    ''' it finishes.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.LoadData(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Detection runs directly only on a verified box. A False return from Boxes_GetVerifiedState
    ''' means the state could not be read, which is reported as a failed detection. An unverified
    ''' box is passed to the main form's verification with the DetectSerial type for this single
    ''' MAC.
    ''' </summary>
    Private Sub cmdDetect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDetect.Click
        Dim IsVerified As Boolean

        Try
            'detection can only be done directly on a verified box
            If (dbAccess.Boxes_GetVerifiedState(Me.m_MacNum, IsVerified)) Then
                'success

                If (IsVerified) Then
                    Dim frm As New frmSerialDetect

                    frm.MacNum = Me.m_MacNum
                    frm.ShowDialog(Me)
                    ' A form shown with ShowDialog is not disposed when it closes, so it is
                    ' disposed here after the dialog returns.
                    frm.Dispose()

                Else
                    ' VerifyDevices takes a set of MACs; a set with only this device is built for
                    ' it.
                    Dim MacSet As New HashSet(Of String)

                    MacSet.Add(Me.m_MacNum)
                    frmMaine.DefInstance.VerifyDevices(VerifyTypes.DetectSerial, MacSet)
                End If

            Else
                'error

                MsgBox("Card detection could not be performed at this time.", MsgBoxStyle.Exclamation, "Detection Failed")
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Copies each row's detected type into its programmed type when the two differ, the detected
    ''' type is not 1, and the type is in m_ValidTypes. The detected type is read from the Detected
    ''' cell's Tag, because its Value holds display text. For example, programmed 0 with detected 5
    ''' (a listed type) becomes 5. Because 0 is always in m_ValidTypes, a row with a programmed card
    ''' but nothing detected (Tag 0) is reset to none.
    ''' </summary>
    Private Sub cmdMatch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdMatch.Click
        Dim HasChanged As Boolean
        Dim RowType As Integer
        Dim RowDetected As Integer

        Try
            'proceed only if changing

            HasChanged = False
            Me.dg1.SuspendLayout()
            ' Clearing the current cell ends any open combo edit, so the values compared and
            ' overwritten below are the committed ones.
            Me.dg1.CurrentCell = Nothing

            For Each dr As DataGridViewRow In Me.dg1.Rows
                'get values to compare
                RowType = dr.Cells(ColType).Value
                ' The Tag holds the integer detected type; LoadData stores 0 there when nothing is
                ' detected.
                RowDetected = dr.Cells(ColDetect).Tag

                If (RowType <> RowDetected) Then
                    'programmed and detected types differ

                    If (RowDetected <> 1) Then          'ignore unknown cards
                        If (Me.m_ValidTypes.Contains(RowDetected)) Then
                            'make a change

                            dr.Cells(ColType).Value = RowDetected
                            HasChanged = True
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        Finally
            Me.dg1.ResumeLayout()

            ' Marked as a card change so that SaveData processes the grid rows; the Finally block
            ' ensures this even if a later row throws.
            If (HasChanged) Then
                'something changed
                Me.SetChangedState(True, True)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The label text is updated on every selection, but a change is flagged only when the user
    ''' made it, not while InitAutoNumList or LoadAutoNumValues are filling the combo.
    ''' </summary>
    Private Sub cboAutoNumType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboAutoNumType.SelectedIndexChanged
        Try
            Me.SetupForAutoNumType()

            If (Not Me.m_IgnoreClicks) Then
                Me.SetChangedState(True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub chkAllowConflicts_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAllowConflicts.CheckedChanged
        Try
            If (Not Me.m_IgnoreClicks) Then
                Me.SetChangedState(True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Marks a pending change for typed edits; text set by LoadAutoNumValues runs with
    ''' m_IgnoreClicks True and is not counted.
    ''' </summary>
    Private Sub txtFirstAutoCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFirstAutoCode.TextChanged
        Try
            If (Not Me.m_IgnoreClicks) Then
                Me.SetChangedState(True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Allow_Digits_Only is handed the key code. A result of 0 is treated as a rejected key and the
    ''' key press is marked handled so it never reaches the text box. Any exception also drops the
    ''' key.
    ''' </summary>
    Private Sub txtFirstAutoCode_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFirstAutoCode.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)

            Allow_Digits_Only(KeyAscii)

            If (KeyAscii = 0) Then e.Handled = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' This event fires when a cell first becomes dirty, so the first edit of any programmed type
    ''' marks both info and cards as changed.
    ''' </summary>
    Private Sub dg1_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dg1.CurrentCellDirtyStateChanged
        Try
            If (Not Me.m_IgnoreClicks) Then
                Me.SetChangedState(True, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Handling this event replaces the grid's default error dialog with a trace entry; the edit
    ''' that raised it is not applied.
    ''' </summary>
    Private Sub dg1_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dg1.DataError
        Try
            'handling the event keeps the default error dialog from popping up

            System.Diagnostics.Trace.WriteLine(e.Exception.ToString())

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Clears group membership for every port in MinPort..MaxPort that belongs to CardNum, across
    ''' all group member records loaded for this box. Each record is cloned, the clone is edited,
    ''' and the pair is written with GroupMemList_UpdateMembers only when something changed.
    ''' AnyChanged reports whether any record was written. The first failure stops all further work
    ''' and returns False; a box with no records returns True with AnyChanged False.
    ''' InitCardResources uses this to drop ports beyond a smaller card's station count while
    ''' keeping the rest.
    ''' </summary>
    Private Function ClearGroupMemberPorts(ByVal CardNum As Integer, ByVal MinPort As Integer, ByVal MaxPort As Integer, _
                                           ByRef AnyChanged As Boolean) As Boolean
        Dim Port As Integer
        Dim TestCard As Integer
        Dim Success As Boolean
        Dim Changed As Boolean
        Dim OldMem As dbGroupMember
        Dim NewMem As dbGroupMember
        Dim MemList As Dictionary(Of String, dbGroupMember) = Nothing

        Try
            Success = True
            AnyChanged = False

            'select all group member recs for program to do work for

            If (Not dbAccess.GroupMemList_GetLoadedByBox(m_MacNum, MemList)) Then
                'error

                Success = False

            Else
                'success

                If (MemList.Count > 0) Then
                    'some recs exist

                    For Each dctitm As KeyValuePair(Of String, dbGroupMember) In MemList
                        If (Not Success) Then Exit For

                        Changed = False
                        OldMem = dctitm.Value
                        ' The clone is edited while OldMem stays untouched, so membership is
                        ' tested on the stored state and both versions are available for the
                        ' update call.
                        NewMem = OldMem.Clone()

                        For Port = MinPort To MaxPort
                            'test if card number matches

                            TestCard = VCSCardInfo.GetCardNum(Port)

                            ' Ports for which GetCardNum gives a negative number never match; only
                            ' ports on the slot being changed are cleared.
                            If (TestCard >= 0 And TestCard = CardNum) Then
                                'card matches

                                If (OldMem.IsMember(Port)) Then
                                    'membership is set - clear it

                                    If (NewMem.SetMember(Port, False)) Then
                                        'success

                                        Changed = True

                                    Else
                                        'error

                                        Success = False
                                        ' Leaves only the port loop; the record loop then stops at
                                        ' its Success check at the top of the next pass.
                                        Exit For
                                    End If
                                End If
                            End If
                        Next Port

                        ' Records with no membership cleared in range are not written, so
                        ' AnyChanged stays False when nothing on the card was a member.
                        If (Success And Changed) Then
                            'clearing was success and changes indicated

                            If (dbAccess.GroupMemList_UpdateMembers(OldMem, NewMem, CardNum)) Then
                                AnyChanged = True
                            Else
                                Success = False
                            End If
                        End If
                    Next dctitm
                End If
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A disabled auto-number type passes whatever the text holds. Otherwise the code must be
    ''' non-null, exactly CURRENT_CODE_LENGTH characters long and all digits; a string one digit
    ''' short fails even if every character is a digit, and one of the right length containing a
    ''' letter fails too.
    ''' </summary>
    Private Function FirstAutoCodeIsValid(ByVal AutoNumType As Integer, ByVal FirstAutoCode As String) As Boolean
        'Since the auto number value must be checked in conjunction with the type
        'of numbering to be performed, there are no validity checks performed on this
        'value when it is being entered.  Thus, this check must be performed by the
        'save logic.

        Dim Result As Boolean

        Try
            Result = False

            If (AutoNumType = 0) Then
                'always valid if auto num disabled

                Result = True

            Else
                If (Not FirstAutoCode Is Nothing) Then
                    'value must be present

                    If (FirstAutoCode.Length = CURRENT_CODE_LENGTH) Then
                        'must be proper length

                        If (AllDigits(FirstAutoCode)) Then
                            'digits only

                            Result = True
                        End If
                    End If
                End If
            End If

            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return Result
        End Try
    End Function

    ''' <summary>
    ''' Returns the ItemVal of the selected list item. When nothing is selected, or the item cannot
    ''' be read, it returns 0, which every caller treats as auto numbering disabled.
    ''' </summary>
    Private Function GetAutoNumType() As Integer
        Dim AutoNumType As Integer = 0

        Try
            If (cboAutoNumType.SelectedItem IsNot Nothing) Then
                AutoNumType = DirectCast(cboAutoNumType.SelectedItem, clsItemForList).ItemVal
            End If

            Return AutoNumType
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' The values 0, 1 and 2 added here are the types PerformAutoNumber and SetupForAutoNumType
    ''' switch on. Setting SelectedIndex raises SelectedIndexChanged, which is why Load sets
    ''' m_IgnoreClicks first. Only the type label and combo follow ALLOW_AUTO_NUM; the first-code
    ''' controls are always hidden here.
    ''' </summary>
    Private Function InitAutoNumList() As Boolean
        Try
            Me.cboAutoNumType.Items.Clear()
            Me.cboAutoNumType.Items.Add(New clsItemForList(0, "Disabled"))
            Me.cboAutoNumType.Items.Add(New clsItemForList(1, "Absolute"))
            Me.cboAutoNumType.Items.Add(New clsItemForList(2, "Sequential"))
            Me.cboAutoNumType.SelectedIndex = 0
            Me.lblAutoNumType.Visible = ALLOW_AUTO_NUM
            Me.cboAutoNumType.Visible = ALLOW_AUTO_NUM
            Me.lblFirstAutoCode.Visible = False
            Me.txtFirstAutoCode.Visible = False
            Me.chkAllowConflicts.Visible = False

            ' Places the keep-settings box one box height below the top of the auto-number label,
            ' using the label position whether or not the label is visible.
            Me.chkKeepSettings.Top = Me.lblAutoNumType.Top + Me.chkKeepSettings.Height
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Brings one slot's dependent records in line with a new card type. A type of 0, or a known
    ''' card with no stations, counts as none and everything in the slot's port range is removed.
    ''' Type 1, or a type not found in the device's card info, leaves NumInputs at 0, so nothing is
    ''' deleted or created. A known card with stations deletes channels, inputs, hunt groups, code
    ''' list and lockdown entries, and group memberships beyond its station or talkback range, then
    ''' creates channel and input records for the remaining ports. Each step runs only if the
    ''' earlier ones succeeded; the caller rolls back the slot's transaction when this returns
    ''' False.
    ''' </summary>
    Private Function InitCardResources(ByVal KeepSettings As Boolean, ByVal CardNum As Integer, ByVal CardType As Integer, _
                                       ByRef CodeListChanged As Boolean, ByRef LockdownChanged As Boolean, _
                                       ByRef ExtSuperChanged As Boolean, ByRef GroupMemsChanged As Boolean, _
                                       ByRef NewChannels As List(Of ChannelItem)) As Boolean
        Dim Success As Boolean
        Dim CardMin As Integer
        Dim CardMax As Integer
        Dim IsNone As Boolean
        Dim IsTalkback As Boolean
        Dim IsStation As Boolean
        Dim TalkMax As Integer
        Dim StationMax As Integer
        Dim NumInputs As Integer
        Dim ci As CardItem = Nothing

        Try
            Success = True
            IsNone = False
            IsTalkback = False
            IsStation = False
            NumInputs = 0
            CodeListChanged = False
            LockdownChanged = False
            ExtSuperChanged = False
            GroupMemsChanged = False
            NewChannels = Nothing

            'init for easier programming
            CardMin = VCSCardInfo.GetMinPort(CardNum)
            CardMax = VCSCardInfo.GetMaxPort(CardNum)

            ' Both limits start at the slot's last port, so a trim branch that compares them with
            ' CardMax removes nothing unless a card narrows the range below.
            TalkMax = CardMax
            StationMax = CardMax

            ' Type 0 means the slot is empty, and all of its programming is removed by the steps
            ' below.
            If (CardType = 0) Then
                'no card is present

                IsNone = True

            ElseIf (CardType <> 1) Then
                'any other value treated same as unknown

                ci = DEVINFO(Me.m_DevType).CardInfo.GetItem(CardType)

                ' When no CardItem is found, the flags stay False and NumInputs stays 0, so every
                ' deletion guarded by NumInputs and both creation steps are skipped and the slot's
                ' existing programming is left as it is.
                If (ci IsNot Nothing) Then
                    'card is known

                    'all known cards are handled the same as new ones
                    NumInputs = -1

                    ' NumInputs = -1 only marks a known card; it is the value that enables the
                    ' trim and create steps. A known card with zero stations is handled like an
                    ' empty slot.
                    If (ci.NumStations <= 0) Then
                        'no stations on this card

                        IsNone = True
                    Else
                        'store stations

                        IsStation = True
                        ' Stations take the first ports of the slot. For example, if the slot
                        ' spans ports 8 to 15 and the card has 4 stations, StationMax is 11 and
                        ' ports 12 to 15 are surplus.
                        StationMax = CardMin + ci.NumStations - 1

                        ' A station count of zero or less, or more stations than the slot has
                        ' ports, gives a StationMax outside the slot; the whole change then fails
                        ' before anything is deleted.
                        If (StationMax < CardMin Or StationMax > CardMax) Then
                            'out of range

                            Success = False

                        Else
                            If (ci.IsTalkback) Then
                                If (ci.NumTalkback > 0) Then
                                    'setup talkbacks

                                    IsTalkback = True
                                    ' Talkbacks also start at the slot's first port; in the 8 to
                                    ' 15 example with 2 talkbacks, TalkMax is 9 and inputs from
                                    ' port 10 up are removed.
                                    TalkMax = CardMin + ci.NumTalkback - 1

                                    ' Talkbacks must fit inside the station range, since each
                                    ' input is created on the channel of the same port.
                                    If (TalkMax < CardMin Or TalkMax > StationMax) Then
                                        'talkbacks out of range

                                        Success = False
                                    End If

                                    'beyond this, everything else is the same as station
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Channels: an empty slot loses all of them, and a station card loses only the ports
            ' past StationMax. Channels are trimmed even when keep settings is off, because
            ' InitChannelRecs later resets the remaining ones to defaults.
            If (Success) Then
                'init all channels by deleting - custom for new card programming

                If (IsNone) Then
                    'all channels must be removed

                    If (Not dbAccess.Channels_Delete(Me.m_MacNum, CardMin, CardMax)) Then Success = False

                Else
                    If (NumInputs <> 0) Then
                        'some channels must be removed

                        If (IsStation) Then
                            'some stations must remain

                            If (StationMax < CardMax) Then
                                'remove only excess channels

                                If (Not dbAccess.Channels_Delete(Me.m_MacNum, StationMax + 1, CardMax)) Then Success = False
                            End If

                        Else
                            'no stations must remain

                            If (Not dbAccess.Channels_Delete(Me.m_MacNum, CardMin, CardMax)) Then Success = False
                        End If
                    End If
                End If
            End If

            ' Inputs and their extended supervision entries are removed over the same range. This
            ' step does not consult KeepSettings: a talkback card keeps inputs up to TalkMax, and
            ' any other card loses all of the slot's inputs. The ExtSuperList deletion runs only
            ' after the input deletion succeeds.
            If (Success) Then
                'init all inputs by deleting - custom for new card programming

                If (IsNone) Then
                    'all inputs must be removed

                    If (Not dbAccess.Inputs_Delete(Me.m_MacNum, BASE_INPUT_INDEX, CardMin, CardMax)) Then
                        Success = False

                    ElseIf (Not dbAccess.ExtSuperList_DeleteRange(Me.m_MacNum, 0, CardMin, CardMax, ExtSuperChanged)) Then
                        Success = False
                    End If

                Else
                    If (NumInputs <> 0) Then
                        'some inputs must be removed

                        If (IsTalkback) Then
                            'some talkbacks must remain

                            If (TalkMax < CardMax) Then
                                'eliminate excess talkbacks

                                If (Not dbAccess.Inputs_Delete(Me.m_MacNum, BASE_INPUT_INDEX, TalkMax + 1, CardMax)) Then
                                    Success = False

                                ElseIf (Not dbAccess.ExtSuperList_DeleteRange(Me.m_MacNum, 0, TalkMax + 1, CardMax, ExtSuperChanged)) Then
                                    Success = False
                                End If
                            End If

                        Else
                            'remove all inputs

                            If (Not dbAccess.Inputs_Delete(Me.m_MacNum, BASE_INPUT_INDEX, CardMin, CardMax)) Then
                                Success = False

                            ElseIf (Not dbAccess.ExtSuperList_DeleteRange(Me.m_MacNum, 0, CardMin, CardMax, ExtSuperChanged)) Then
                                Success = False
                            End If
                        End If
                    End If
                End If
            End If

            ' Hunt groups are kept up to TalkMax only for a talkback card with keep settings on;
            ' otherwise every hunt group entry in the slot's range is deleted.
            If (Success) Then
                'init all hunt groups by deleting - custom for new card programming

                If (IsNone) Then
                    'all hunt groups must be removed

                    'remove all programming for card
                    If (Not dbAccess.HuntGroups_Delete(Me.m_MacNum, CardMin, CardMax)) Then Success = False

                Else
                    If (NumInputs <> 0) Then
                        'some hunt group members must be removed

                        If (IsTalkback And KeepSettings) Then
                            'some talkbacks must remain

                            If (TalkMax < CardMax) Then
                                'remove only excess channels

                                If (Not dbAccess.HuntGroups_Delete(Me.m_MacNum, TalkMax + 1, CardMax)) Then Success = False
                            End If

                        Else
                            'no talkbacks must remain or keep setting not indicated

                            If (Not dbAccess.HuntGroups_Delete(Me.m_MacNum, CardMin, CardMax)) Then Success = False
                        End If
                    End If
                End If
            End If

            ' Channel entries in the code list, and lockdowns over the same range, are kept up to
            ' StationMax only when keep settings is on; otherwise the whole slot's entries go.
            ' CodeListChanged and LockdownChanged tell SaveData which device lists need an update.
            If (Success) Then
                'init all buttons by deleting - custom for new card programming

                If (IsNone) Then
                    'all buttons must be removed

                    If (Not dbAccess.CodeList_DeleteRange(Me.m_MacNum, CodeListItemTypes.Channel, CardMin, CardMax, CodeListChanged)) Then
                        Success = False

                    ElseIf (Not dbAccess.Lockdown_DeleteRange(Me.m_MacNum, CardMin, CardMax, LockdownChanged)) Then
                        Success = False
                    End If

                Else
                    If (NumInputs <> 0) Then
                        'some buttons must be removed

                        If (IsStation And KeepSettings) Then
                            'some stations must remain

                            If (StationMax < CardMax) Then
                                'remove only excess channels

                                If (Not dbAccess.CodeList_DeleteRange(Me.m_MacNum, CodeListItemTypes.Channel, StationMax + 1, CardMax, CodeListChanged)) Then
                                    Success = False

                                ElseIf (Not dbAccess.Lockdown_DeleteRange(Me.m_MacNum, StationMax + 1, CardMax, LockdownChanged)) Then
                                    Success = False
                                End If
                            End If

                        Else
                            'no stations must remain or keep setting not indicated

                            If (Not dbAccess.CodeList_DeleteRange(Me.m_MacNum, CodeListItemTypes.Channel, CardMin, CardMax, CodeListChanged)) Then
                                Success = False

                            ElseIf (Not dbAccess.Lockdown_DeleteRange(Me.m_MacNum, CardMin, CardMax, LockdownChanged)) Then
                                Success = False
                            End If
                        End If
                    End If
                End If
            End If

            ' Group membership is trimmed port by port only when the card supports groups and keep
            ' settings is on; otherwise every group item map for the card is deleted. When
            ' NumInputs is not zero a CardItem was found, so it is set when HasGroups is read
            ' here.
            If (Success) Then
                'init all supervised groups by deleting - custom for new card programming

                If (IsNone) Then
                    'all supervised groups must be removed

                    'remove all programming for card
                    If (Not dbAccess.GroupMemList_DeleteItemMaps(Me.m_MacNum, CardNum, GroupMemsChanged)) Then
                        'error

                        Success = False
                    End If

                Else
                    If (NumInputs <> 0) Then
                        'some supervised groups removed

                        If (IsStation And KeepSettings And ci.HasGroups) Then
                            'some stations must remain

                            If (StationMax < CardMax) Then
                                'remove only excess channels

                                If (Not Me.ClearGroupMemberPorts(CardNum, StationMax + 1, CardMax, GroupMemsChanged)) Then
                                    'error

                                    Success = False
                                End If
                            End If

                        Else
                            'no stations must remain or keep setting not indicated

                            If (Not dbAccess.GroupMemList_DeleteItemMaps(Me.m_MacNum, CardNum, GroupMemsChanged)) Then
                                'error

                                Success = False
                            End If
                        End If
                    End If
                End If
            End If

            ' NumInputs is an Integer and IsStation a Boolean, so this is a bitwise And: True
            ' converts to -1, giving -1 And -1 = -1, which is True; if either is 0 the result is
            ' 0. Channels are therefore created only for a known card with stations, over
            ' CardMin..StationMax.
            If (Success And (NumInputs And IsStation)) Then
                'channels for card must be created

                If (Not Me.InitChannelRecs(KeepSettings, CardMin, StationMax, ci, NewChannels)) Then Success = False
            End If

            ' By the same And rule, inputs are created only for a known talkback card, over
            ' CardMin..TalkMax, after the channels they attach to exist.
            If (Success) Then
                'inputs need to be touched

                If (Success And (NumInputs And IsTalkback)) Then
                    'inputs must be created

                    If (Not Me.InitInputRecs(KeepSettings, CardMin, TalkMax, ci)) Then Success = False
                End If
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Makes sure each port from MinPort to MaxPort has a channel record that suits the card. A
    ''' missing port is inserted with device defaults. An existing port is overwritten with defaults
    ''' when keep settings is off. With keep settings on, the existing record is kept and only
    ''' fields the card cannot support are reset. Ports that were inserted or reset are returned in
    ''' NewChannels for auto numbering. The first database failure stops the loop and returns False,
    ''' leaving earlier writes for the caller's transaction to roll back.
    ''' </summary>
    Private Function InitChannelRecs(ByVal KeepSettings As Boolean, ByVal MinPort As Integer, ByVal MaxPort As Integer, _
                                     ByVal ci As CardItem, ByRef NewChannels As List(Of ChannelItem)) As Boolean
        Dim Port As Integer
        Dim Success As Boolean
        Dim DoInsert As Boolean
        Dim DoUpdate As Boolean
        Dim DoAutoNum As Boolean
        Dim ListPos As Integer
        Dim ChanHasInput As Boolean
        Dim NewItem As ChannelItem
        Dim Chan As dbChannel
        Dim ChanDef As dbChannel
        Dim ChanDic As Dictionary(Of Integer, dbChannel) = Nothing

        Try
            Success = True
            ListPos = 0
            NewChannels = New List(Of ChannelItem)

            If (Not dbAccess.Channels_GetRange(Me.m_MacNum, MinPort, MaxPort, ChanDic)) Then
                'error

                Success = False

            Else
                'success

                'create default to give all settings
                ChanDef = New dbChannel()

                ' One default record, built from the device type, serves as the template for every
                ' port and as the reference values the keep-settings checks compare against.
                InitDefaults(ChanDef, Me.m_DevType)

                ChanDef.MacNum = Me.m_MacNum

                For Port = MinPort To MaxPort
                    DoInsert = False
                    DoUpdate = False
                    DoAutoNum = False
                    ' Each port gets its own clone so that setting Channel or other fields never
                    ' alters the shared template.
                    Chan = ChanDef.Clone()
                    Chan.Channel = Port
                    ' ListPos is the station's position on the card, 0 for MinPort; with MinPort
                    ' 8, port 10 reads entry 2.
                    ChanHasInput = ci.HasInput(ListPos)

                    If (Not ChanDic.ContainsKey(Port)) Then
                        'insert this record

                        DoInsert = True
                        DoAutoNum = True

                    ElseIf (Not KeepSettings) Then
                        'settings must be reset to defaults

                        DoUpdate = True
                        DoAutoNum = True

                    Else
                        'setting can stay - only update what needs to change

                        Chan = ChanDic.Item(Port).Clone()

                        ' Supervision is turned off on channels of a card type that is not
                        ' supervised; on a supervised card the existing setting stays.
                        If (Chan.Supervised) Then
                            'currently supervised

                            If (Not ci.IsSupervised) Then
                                'change to unsupervised

                                Chan.Supervised = False
                                DoUpdate = True
                            End If
                        End If

                        ' Pre-announce, privacy tone and caller ID are reset to defaults only on
                        ' channels without an input; channels with an input keep their stored
                        ' values.
                        If (Chan.PreAnnounce <> ChanDef.PreAnnounce AndAlso Not ChanHasInput) Then
                            'pre announce out of bounds

                            Chan.PreAnnounce = ChanDef.PreAnnounce
                            DoUpdate = True
                        End If

                        If (Chan.PrivacyTone <> ChanDef.PrivacyTone AndAlso Not ChanHasInput) Then
                            'privacy tone out of bounds

                            Chan.PrivacyTone = ChanDef.PrivacyTone
                            DoUpdate = True
                        End If

                        ' The name and number are compared with StrComp, and a difference in
                        ' either resets both together, so a channel never keeps a name paired with
                        ' a default number.
                        If ((StrComp(Chan.CIDName, ChanDef.CIDName) <> 0 Or StrComp(Chan.CIDNumber, ChanDef.CIDNumber) <> 0) AndAlso Not ChanHasInput) Then
                            'name or number out of bounds

                            Chan.CIDName = ChanDef.CIDName
                            Chan.CIDNumber = ChanDef.CIDNumber
                            DoUpdate = True
                        End If
                    End If

                    ' Kept channels that needed no change are neither inserted nor updated, so a
                    ' slot re-saved with keep settings on writes only what differs.
                    If (DoInsert) Then
                        If (Not dbAccess.Channels_Add(Chan)) Then
                            'error

                            Success = False
                            Exit For
                        End If

                    Else
                        If (DoUpdate) Then
                            If (Not dbAccess.Channels_Update(Chan)) Then
                                'error

                                Success = False
                                Exit For
                            End If
                        End If
                    End If

                    'track channels that are new or reset
                    If (DoAutoNum) Then
                        ' Only inserted or reset channels are listed; channels kept with their
                        ' settings are not given auto dial codes.
                        NewItem = New ChannelItem()
                        NewItem.ChannelNum = Port
                        NewItem.HasInput = ChanHasInput
                        NewChannels.Add(NewItem)
                    End If

                    ListPos += 1
                Next Port
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Works like InitChannelRecs for inputs: a missing port is inserted from the device defaults,
    ''' an existing one is overwritten with defaults when keep settings is off, and with keep
    ''' settings on only supervision is turned off for an unsupervised card. All reads and writes
    ''' use BASE_INPUT_INDEX. The first database failure stops the loop and returns False.
    ''' </summary>
    Private Function InitInputRecs(ByVal KeepSettings As Boolean, ByVal MinPort As Integer, ByVal MaxPort As Integer, _
                                   ByVal ci As CardItem) As Boolean
        Dim Port As Integer
        Dim Success As Boolean
        Dim DoInsert As Boolean
        Dim DoUpdate As Boolean
        Dim ListPos As Integer
        Dim InputFuncDefault As Integer
        Dim InputRec As dbInput
        Dim InputRecDef As dbInput
        Dim InputDic As Dictionary(Of Integer, dbInput) = Nothing

        Try
            Success = True
            ListPos = 0

            'read all input recs into a dictionary

            If (Not dbAccess.Inputs_GetRange(Me.m_MacNum, BASE_INPUT_INDEX, MinPort, MaxPort, InputDic)) Then
                'error

                Success = False

            Else
                'success

                InputFuncDefault = DEVINFO(Me.m_DevType).InputFuncDefault

                'create default to give all settings
                InputRecDef = New dbInput()

                ' The template is built from the device's default input function, and its auto
                ' link is restored for that same function, so new inputs start consistent with the
                ' device type.
                InitDefaults(InputRecDef, InputFuncDefault)

                InputRecDef.MacNum = Me.m_MacNum
                InputRecDef.RestoreAutoLink(InputFuncDefault)

                For Port = MinPort To MaxPort
                    DoInsert = False
                    DoUpdate = False
                    InputRec = InputRecDef.Clone()
                    InputRec.InputNum = Port
                    ' InputNum and Channel are both set to the port, so each input belongs to the
                    ' channel of the same number; InitCardResources creates those channels first.
                    InputRec.Channel = Port

                    If (Not InputDic.ContainsKey(Port)) Then
                        'insert this record

                        DoInsert = True

                    ElseIf (Not KeepSettings) Then
                        'settings have changed - use all defaults

                        DoUpdate = True

                    Else
                        'setting can stay - only update what needs to change

                        InputRec = InputDic.Item(Port).Clone()

                        ' This is the only field adjusted when settings are kept; everything else
                        ' on an existing input stays as stored.
                        If (InputRec.Supervised) Then
                            'currently supervised

                            If (Not ci.IsSupervised) Then
                                'change to unsupervised

                                InputRec.Supervised = False
                                DoUpdate = True
                            End If
                        End If
                    End If

                    If (DoInsert) Then
                        If (Not dbAccess.Inputs_Add(InputRec)) Then
                            'error

                            Success = False
                            Exit For
                        End If

                    ElseIf (DoUpdate) Then
                        If (Not dbAccess.Inputs_Update(InputRec)) Then
                            'error

                            Success = False
                            Exit For
                        End If
                    End If

                    ListPos += 1
                Next Port
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills the auto-number controls from the box's stored properties, or with disabled defaults
    ''' when MacNum is empty or the read fails. Allow-conflicts is forced off whenever the type is
    ''' 0. If the stored type has no matching combo entry, the combo falls back to 0 and False is
    ''' returned. The Finally call keeps the label and visibility in step with the final selection
    ''' on every path.
    ''' </summary>
    Private Function LoadAutoNumValues() As Boolean
        Dim Success As Boolean
        Dim AutoNumType As Integer
        Dim FirstAutoCode As String
        Dim AllowCodeConflicts As Boolean
        Dim HybProp As dbHybridProps = Nothing

        Try
            Success = True
            FirstAutoCode = ""
            AllowCodeConflicts = False
            AutoNumType = 0

            'set the max code length allowed
            Me.txtFirstAutoCode.MaxLength = CURRENT_CODE_LENGTH

            ' No box means no properties to read; the controls then show an empty code, conflicts
            ' off and disabled numbering, and the result stays True.
            If (Len(Me.m_MacNum) > 0) Then
                If (Not dbAccess.HybridProps_GetItem(Me.m_MacNum, HybProp)) Then
                    'error

                    Success = False

                Else
                    'success

                    AutoNumType = HybProp.AutoNumType
                    FirstAutoCode = HybProp.FirstAutoCode
                    AllowCodeConflicts = HybProp.AllowCodeConflicts
                End If
            End If

            Me.txtFirstAutoCode.Text = FirstAutoCode

            If (AutoNumType = 0) Then
                'auto numbering disabled - force conflicts to false

                Me.chkAllowConflicts.Checked = False
            Else
                'whatever was pulled from the database

                Me.chkAllowConflicts.Checked = AllowCodeConflicts
            End If

            ' When the stored type matches no entry, conflicts are cleared and Disabled is
            ' selected so the controls never show a type the combo does not list.
            If (Not SelectComboByValue(Me.cboAutoNumType, AutoNumType)) Then
                'error

                Success = False

                Me.chkAllowConflicts.Checked = False
                SelectComboByValue(Me.cboAutoNumType, 0)
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        Finally
            'refresh the display after loading data
            Call SetupForAutoNumType()
        End Try
    End Function

    ''' <summary>
    ''' Refreshes every grid row from the stored serial card records. InitForDevice True, used by
    ''' Load, first rebuilds the rows and combo list through SetupForDevice; Cancel passes False and
    ''' keeps them. Each row is reset, its combo items restored, matched to its stored record and
    ''' given a status and colour. Each row has its own Try, so a bad row sets the result to False
    ''' while the others still load. The Finally block restores m_IgnoreClicks to its value on entry
    ''' and clears the changed state.
    ''' </summary>
    Public Function LoadData(ByVal InitForDevice As Boolean) As Boolean
        Dim Success As Boolean
        Dim ci As CardItem
        Dim SaveState As Boolean
        Dim CardPosition As Integer
        Dim CardNum As Integer
        Dim CardDetected As Integer
        Dim ItemStr As String
        Dim Status As String
        Dim CardUnknown As Boolean
        Dim StyleRegular As DataGridViewCellStyle
        Dim StyleGood As DataGridViewCellStyle
        Dim StyleConf As DataGridViewCellStyle
        Dim StyleWork As DataGridViewCellStyle
        Dim Row As DataGridViewRow
        Dim NewItem As TypeItem
        Dim ComboCell As DataGridViewComboBoxCell
        Dim CardList As Dictionary(Of Integer, dbSerialCard) = Nothing

        Try
            Success = True
            ' The incoming value is restored in Finally, so when Load calls this with
            ' m_IgnoreClicks already True it stays True until Load resets it.
            SaveState = Me.m_IgnoreClicks
            Me.m_IgnoreClicks = True

            Me.dg1.SuspendLayout()
            ' Clearing the current cell ends any open edit, so an in-progress combo value cannot
            ' land on a row after it has been reloaded.
            Me.dg1.CurrentCell = Nothing

            If (InitForDevice) Then
                If (Not Me.SetupForDevice()) Then Success = False
            End If

            'load the auto num props
            If (Not Me.LoadAutoNumValues()) Then Success = False

            'define cell styles statically
            StyleGood = Me.dg1.DefaultCellStyle.Clone()
            ' Each style is cloned from the grid default so only the text colour differs; the
            ' selection colour is set the same so a selected cell keeps its status colour.
            StyleGood.ForeColor = GOOD_COLOR
            StyleGood.SelectionForeColor = GOOD_COLOR

            StyleConf = Me.dg1.DefaultCellStyle.Clone()
            StyleConf.ForeColor = CONF_COLOR
            StyleConf.SelectionForeColor = CONF_COLOR

            StyleWork = Me.dg1.DefaultCellStyle.Clone()
            StyleWork.ForeColor = WORK_COLOR
            StyleWork.SelectionForeColor = WORK_COLOR

            ' Without a MAC the card list stays Nothing and every row shows an empty slot with no
            ' status.
            If (Len(Me.m_MacNum) > 0) Then
                If (Not dbAccess.SerialCards_GetAllForBox(Me.m_MacNum, CardList)) Then Success = False
            End If

            For Each Row In Me.dg1.Rows
                Try
                    CardPosition = 0
                    Status = ""
                    ItemStr = ""
                    CardUnknown = False
                    CardNum = 0
                    CardDetected = 0
                    StyleRegular = Me.dg1.DefaultCellStyle
                    ci = Nothing

                    ' Every row starts as an empty slot with nothing detected, so a slot with no
                    ' stored record shows that state.
                    Row.Cells(ColType).Value = 0
                    Row.Cells(ColDetect).Value = NONE_TEXT
                    Row.Cells(ColDetect).Tag = 0
                    Row.Cells(ColStatus).Value = ""
                    Row.Cells(ColStatus).Style = Me.dg1.DefaultCellStyle

                    ComboCell = DirectCast(Row.Cells(ColType), DataGridViewComboBoxCell)

                    ' An unknown stored type is added to a single cell's items, which makes that
                    ' cell's count one larger than the column list. Rebuilding the items here
                    ' removes it on the next load. When no column list was captured, the cell's
                    ' items are simply cleared.
                    If (Me.m_DefComboItems Is Nothing) Then
                        'force a clear if there are no items
                        ComboCell.Items.Clear()

                    ElseIf (ComboCell.Items.Count <> Me.m_DefComboItems.Count) Then
                        'counts must match

                        ComboCell.Items.Clear()
                        ComboCell.Items.AddRange(Me.m_DefComboItems)
                    End If

                    'start by getting card position
                    CardPosition = CInt(Row.Cells(ColCard).Value)

                    ' The Card column is 1-based while stored records are keyed by a 0-based slot,
                    ' so the row showing card 2 reads key 1. A row with no positive card number
                    ' keeps its reset values and an empty status.
                    If (CardPosition > 0) Then
                        CardPosition -= 1

                        If (Not CardList Is Nothing) Then
                            'configured cards exist -- test for card present
                            If (CardList.ContainsKey(CardPosition)) Then
                                Dim CardRec As dbSerialCard = CardList.Item(CardPosition)

                                'config data
                                CardNum = CardRec.CardType
                                CardDetected = CardRec.DetectedType

                                ' A stored type missing from the combo gets an "Unknown Card"
                                ' entry in this cell only, so the cell can show the value and the
                                ' row is flagged.
                                If (Not Me.m_ValidTypes.Contains(CardNum)) Then
                                    'unknown card

                                    NewItem = New TypeItem()

                                    NewItem.CardType = CardNum
                                    NewItem.Description = "Unknown Card - ( " & CStr(CardNum) & " )"
                                    ComboCell.Items.Add(NewItem)
                                    CardUnknown = True
                                End If

                                'set the combo selection
                                Row.Cells(ColType).Value = CardNum

                                ' A detected type of 0 means nothing was found; the Detected cell
                                ' then keeps NONE_TEXT and a Tag of 0.
                                If (CardDetected <> 0) Then
                                    'become more knowledgeable only if devices found

                                    If (Me.m_DevType >= 0) Then
                                        ci = DEVINFO(Me.m_DevType).CardInfo.GetItem(CardDetected)

                                        If (ci IsNot Nothing) Then ItemStr = ci.Description
                                    End If

                                    ' A detected type of 1, or one with no description for this
                                    ' device, is shown with its number and also marks the row
                                    ' unknown.
                                    If (CardDetected = 1 Or Len(ItemStr) = 0) Then
                                        'detected card wasn't found by name

                                        ItemStr = "Unknown Card - ( " & CStr(CardDetected) & " )"
                                        CardUnknown = True
                                    End If

                                    Row.Cells(ColDetect).Value = ItemStr
                                    ' The numeric type goes in the Tag because the Value holds
                                    ' display text; cmdMatch_Click reads it from there.
                                    Row.Cells(ColDetect).Tag = CardDetected
                                End If
                            End If
                        End If

                        ' The checks run in order, so an unknown type wins over the rest. For
                        ' example, programmed 5 and detected 5 gives Detected, programmed 5 and
                        ' detected 7 gives Conflict, programmed 0 and detected 7 gives New Card
                        ' Found, and programmed 5 with nothing detected gives Not Detected.
                        If (CardUnknown) Then
                            'error condition

                            Status = "Unknown Card"
                            StyleRegular = StyleConf

                        ElseIf (CardNum = 0 And CardDetected = 0) Then
                            'no card, no detection

                            Status = ""
                            StyleRegular = Me.dg1.DefaultCellStyle

                        ElseIf (CardNum = 0 And CardDetected <> 0) Then
                            'card detected but not programmed

                            Status = "New Card Found"
                            StyleRegular = StyleWork

                        ElseIf (CardNum <> 0 And CardDetected = 0) Then
                            'card not detected

                            Status = "Not Detected"
                            StyleRegular = StyleConf

                        ElseIf (CardNum = CardDetected) Then
                            'card programmed and detected equals

                            Status = "Detected"
                            StyleRegular = StyleGood

                        Else
                            'card programmed and detected differ

                            Status = "Conflict"
                            StyleRegular = StyleConf
                        End If
                    End If

                    Row.Cells(ColStatus).Value = Status
                    Row.Cells(ColStatus).Style = StyleRegular

                Catch ex As Exception
                    'continue trying to load other cards if there is a problem with load

                    Success = False

                    Trace.WriteLine(ex.ToString())
                End Try
            Next Row

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        Finally
            Me.dg1.ResumeLayout()

            ' Restoring rather than forcing False lets a caller that was already ignoring events
            ' keep doing so.
            Me.m_IgnoreClicks = SaveState
            Me.SetChangedState(False)
        End Try
    End Function

    ''' <summary>
    ''' Assigns dial codes to the channels in NewChannels inside one transaction. It returns True
    ''' with no changes when ALLOW_AUTO_NUM is False, the type is 0, or the list is empty or
    ''' Nothing. Absolute mode adds the channel number to the first code; sequential mode gives
    ''' consecutive codes starting at the first code. Codes that come out too long, or, when
    ''' conflicts are not allowed, already exist, are skipped and AnySkipped is set. After
    ''' assigning, the code list and lockdowns are synchronized, and in sequential mode the next
    ''' unused code is stored as the new first code.
    ''' </summary>
    Private Function PerformAutoNumber(ByVal AutoNumType As Integer, ByVal FirstAutoCode As String, ByVal AllowConflicts As Boolean, _
                                       ByVal NewChannels As List(Of ChannelItem), ByRef AnySkipped As Boolean) As Boolean
        'what codes will be assigned:
        'absolute - for each relative port, place the first code incremented by the port number
        'sequential - on a port by port basis, place the next code starting with the FirstAutoCode

        Dim AbsCode As Integer
        Dim SeqCode As Integer
        Dim FirstPort As Integer
        Dim NewCode As String
        Dim Success As Boolean
        Dim TransName As String = ""
        Dim Skip As Boolean
        ' Assigning Nothing to a Boolean gives False, so the caller ID feature stays off unless
        ' the device check below turns it on.
        Dim UseFeature As Boolean = Nothing
        Dim ChanFeature As Boolean
        Dim AnyCodeSet As Boolean
        Dim ListChanged As Boolean
        Dim LockdownChanged As Boolean
        Dim NewItem As ChannelItem
        Dim CodeSetHash As HashSet(Of String) = Nothing
        Dim ChanList As List(Of String) = Nothing
        Dim LockList As List(Of String) = Nothing
        Dim CodeSet As HashSet(Of CodeListItemTypes)

        Try
            'first let's see if anything needs to be done
            Success = True
            AnySkipped = False
            AnyCodeSet = False
            ListChanged = False
            LockdownChanged = False

            ' CBool makes any non-zero type count as enabled. AndAlso keeps Count from being read
            ' when the list is Nothing.
            If (ALLOW_AUTO_NUM And CBool(AutoNumType) And Not NewChannels Is Nothing AndAlso NewChannels.Count > 0) Then
                'auto num must be active and some new channels must be present

                'verify the auto number and store it
                If (FirstAutoCode Is Nothing) Then
                    'should not happen

                    Success = False

                ElseIf (FirstAutoCode.Length <> CURRENT_CODE_LENGTH) Then
                    'check the correct length again

                    Success = False

                Else
                    'store value - proper string already checked
                    AbsCode = CInt(FirstAutoCode)

                    'setup for absolute and sequential
                    SeqCode = AbsCode

                    'test for the channel caller ID feature
                    If (CURRENT_CODE_LENGTH <= 10) Then
                        ' The channel caller ID flag is used only when codes are at most ten
                        ' digits long and the device type allows it for this feature set and
                        ' version; each channel further needs an input.
                        If (DEVINFO(Me.m_DevType).AllowChannelCID(Me.m_FeatSet, Me.m_VersObj)) Then
                            'features indicate the feature should be used

                            UseFeature = True
                        End If
                    End If

                    'get the existing dial codes
                    If (AllowConflicts) Then
                        'no reason to check
                        CodeSetHash = New HashSet(Of String)

                    ElseIf (Not dbAccess.DialCodes_GetUniqueCodes(CodeSetHash)) Then
                        'error

                        Success = False

                    ElseIf (CodeSetHash Is Nothing) Then
                        'error - expected data not returned

                        Success = False
                    End If

                    If (Success) Then
                        'found usable codes for this list

                        If (Not dbAccess.Transaction_Begin(TransName)) Then
                            'error

                            Success = False

                        Else
                            'transaction begun

                            For Each NewItem In NewChannels
                                'each new channel must receive an auto num

                                NewCode = ""
                                Skip = False
                                FirstPort = NewItem.ChannelNum
                                ' Sets the flag only on channels that have an input, matching the
                                ' caller ID fields that InitChannelRecs keeps only on such
                                ' channels.
                                ChanFeature = (UseFeature And NewItem.HasInput)

                                ' For example, with a four-digit code length and first code 0100,
                                ' absolute mode gives channel 12 the code 112, which is padded to
                                ' 0112. Sequential mode gives channels 12, 13 and 14 the codes
                                ' 0100, 0101 and 0102.
                                Select Case (AutoNumType)
                                    Case 1
                                        'add channel to abs start

                                        NewCode = CStr(AbsCode + FirstPort)

                                    Case 2
                                        'map sequences

                                        NewCode = CStr(SeqCode)
                                        ' The counter advances before the conflict check, so a
                                        ' code skipped because it already exists is still used up
                                        ' and the next channel gets the following number.
                                        SeqCode += 1

                                    Case Else
                                        'unknown type -- skip
                                        Skip = True
                                End Select

                                'ensure code length
                                If (Not Skip) Then
                                    ' A code longer than the fixed length is skipped rather than
                                    ' cut down; a shorter one is padded with leading zeros, so
                                    ' every stored code has exactly CURRENT_CODE_LENGTH digits.
                                    If (NewCode.Length > CURRENT_CODE_LENGTH) Then
                                        'too long

                                        Skip = True

                                    ElseIf (NewCode.Length < CURRENT_CODE_LENGTH) Then
                                        'adjust for leading zeros

                                        NewCode = LeadingZeros(NewCode, CURRENT_CODE_LENGTH)
                                    End If
                                End If

                                If (Not Skip) Then
                                    'assign code if it is unique or there is no reason to test

                                    If (Not AllowConflicts) Then
                                        ' When conflicts are allowed, CodeSetHash starts empty and
                                        ' no code is ever checked against it.
                                        If (CodeSetHash.Contains(NewCode)) Then
                                            'already exists and not allowed

                                            Skip = True
                                        End If
                                    End If
                                End If

                                ' A failed channel update is counted as skipped rather than
                                ' failing the whole run, so the transaction can still commit the
                                ' codes that were set.
                                If (Skip) Then
                                    'skip or error

                                    AnySkipped = True

                                Else
                                    'insertable and unique

                                    If (dbAccess.Channels_UpdateCode(Me.m_MacNum, FirstPort, NewCode, ChanFeature, False)) Then
                                        'code set

                                        AnyCodeSet = True

                                        'update the code set
                                        CodeSetHash.Add(NewCode)

                                    Else
                                        'error

                                        AnySkipped = True
                                    End If
                                End If
                            Next NewItem

                            'schedule an update if new codes have been set
                            If (Success) Then
                                If (AnyCodeSet) Then
                                    CodeSet = New HashSet(Of CodeListItemTypes)
                                    CodeSet.Add(CodeListItemTypes.Channel)

                                    ' The code list and lockdowns are synchronized only when at
                                    ' least one code was set; both return the boxes whose lists
                                    ' changed, which are posted to the main form after commit.
                                    If (Not dbAccess.CodeList_Synchronize(Me.m_MacNum, CodeSet, ChanList, ListChanged)) Then Success = False
                                End If
                            End If

                            If (Success) Then
                                'update code lockdowns with any new codes

                                If (AnyCodeSet) Then
                                    If (Not dbAccess.Lockdown_Synchronize(Me.m_MacNum, LockList, LockdownChanged)) Then Success = False
                                End If
                            End If

                            'optionally update the first code
                            If (Success) Then
                                ' In sequential mode the next unused code becomes the stored first
                                ' code, so a later run continues where this one stopped; in the
                                ' example above that is 0103.
                                If (AutoNumType = 2) Then
                                    NewCode = CStr(SeqCode)

                                    ' A next code longer than the fixed length is stored as an
                                    ' empty string.
                                    If (NewCode.Length > CURRENT_CODE_LENGTH) Then
                                        'too long - clear out

                                        NewCode = ""

                                    ElseIf (NewCode.Length < CURRENT_CODE_LENGTH) Then
                                        'adjust for leading zeros

                                        NewCode = LeadingZeros(NewCode, CURRENT_CODE_LENGTH)
                                    End If

                                    If (Not dbAccess.HybridProps_SetFirstAutoCode(Me.m_MacNum, NewCode)) Then Success = False
                                End If
                            End If

                            ' Any failure after Transaction_Begin rolls back every code set in
                            ' this run; the list update notices are posted only after a successful
                            ' commit.
                            If (Not Success) Then
                                'back off
                                dbAccess.Transaction_Rollback()
                            Else
                                If (Not dbAccess.Transaction_Commit()) Then
                                    'error

                                    Success = False
                                Else
                                    'items are saved - post updates if changed
                                    If (ListChanged) Then frmMaine.DefInstance.SetListUpdateRequired(True, ChanList)
                                    If (LockdownChanged) Then frmMaine.DefInstance.SetListUpdateRequired(True, LockList)
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            Return Success
        Catch ex As Exception
            Success = False

            ' The named rollback covers exceptions thrown after the transaction began.
            dbAccess.Transaction_Rollback(TransName)

            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Saves the auto-number settings only when they differ from what is stored. When the type is 0
    ''' on both sides, changes to the first code or the conflict flag are ignored. A change is
    ''' written in its own transaction: disabling clears the stored properties, anything else stores
    ''' all three values, and the box is flagged for an update. After commit the main form is told
    ''' this box changed. The wait cursor is restored in Finally on every path.
    ''' </summary>
    Private Function SaveAutoNumValues(ByVal AutoNumType As Integer, ByVal FirstAutoCode As String, _
                                       ByVal AllowConflicts As Boolean) As Boolean
        Dim Success As Boolean
        Dim IsChanged As Boolean
        Dim TransName As String = ""
        Dim HybProp As dbHybridProps = Nothing

        Try
            Success = True
            IsChanged = False

            Me.Cursor = Cursors.WaitCursor

            ' A failed read of the stored properties returns False without writing anything.
            If (Not dbAccess.HybridProps_GetItem(Me.m_MacNum, HybProp)) Then
                'error

                Success = False
            Else
                'items to check

                If (AutoNumType <> HybProp.AutoNumType) Then
                    'types differ

                    IsChanged = True

                ElseIf (AutoNumType <> 0) Then
                    'same type and set

                    If (AllowConflicts <> HybProp.AllowCodeConflicts) Then
                        'conflict setting changed

                        IsChanged = True

                    ElseIf (StrComp(FirstAutoCode, HybProp.FirstAutoCode) <> 0) Then
                        'first auto code changed

                        IsChanged = True
                    End If
                End If

                If (IsChanged) Then
                    'process change
                    If (Not dbAccess.Transaction_Begin(TransName)) Then
                        'error

                        Success = False
                    Else
                        'transaction begun

                        If (Success) Then
                            ' Type 0 uses the dedicated disable call instead of storing a type of
                            ' 0 together with a code and conflict flag.
                            If (AutoNumType = 0) Then
                                'reset the item if auto numbering is disabled

                                If (Not dbAccess.HybridProps_DisableAutoNumber(Me.m_MacNum)) Then Success = False

                            Else
                                'set the item normally

                                If (Not dbAccess.HybridProps_SetAutoNumProps(Me.m_MacNum, AutoNumType, FirstAutoCode, AllowConflicts)) Then
                                    'error

                                    Success = False
                                End If
                            End If
                        End If

                        'update the VIP to relay the autonum props by specifying a parameter change
                        If (Success) Then
                            ' Flagging the box inside the same transaction means the update flag
                            ' and the new properties are committed or rolled back together.
                            If (Not dbAccess.Boxes_SetUpdateRequired(True, Me.m_MacNum)) Then
                                'error

                                Success = False
                            End If
                        End If

                        If (Not Success) Then
                            'back off

                            dbAccess.Transaction_Rollback()

                        Else
                            'success

                            If (Not dbAccess.Transaction_Commit()) Then
                                'error

                                Success = False
                            Else
                                'success
                                'let anyone looking at this VIP know that data has changed

                                frmMaine.DefInstance.SetUpdateRequired(True, Me.m_MacNum)
                            End If
                        End If
                    End If
                End If
            End If

            Return Success
        Catch ex As Exception
            Success = False

            dbAccess.Transaction_Rollback(TransName)

            Trace.WriteLine(ex.ToString())
            Return False

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Writes pending changes and returns False if anything failed or is still pending. With
    ''' NotifyOnly True, pending changes are never saved: the user is told to apply or cancel, and
    ''' MsgShown tells the caller a message was already shown. Otherwise the auto-number values are
    ''' saved, then each grid row whose type differs from the stored one is written in its own
    ''' transaction inside a multi-transaction. Dependent list updates are flagged once per save,
    ''' and the main form is notified after the multi-transaction ends. With nothing pending it
    ''' returns True.
    ''' </summary>
    Public Function SaveData(ByVal NotifyOnly As Boolean, ByRef MsgShown As Boolean, ByRef AutoCodeError As Boolean) As Boolean
        Dim Success As Boolean
        Dim AnyConf As Boolean
        Dim Fail As Boolean
        Dim UpdateLiveData As Boolean
        Dim SkippedPAG As Boolean
        Dim AutoNumSaved As Boolean
        Dim PerformAutoNum As Boolean = False  'whether to perform auto numbering
        Dim Msg As String
        Dim TransName As String = ""
        Dim CodeListChanged As Boolean
        Dim CodeListSaved As Boolean
        Dim LockdownChanged As Boolean
        Dim LockdownSaved As Boolean
        Dim ExtSuperChanged As Boolean
        Dim ExtSuperSaved As Boolean
        Dim GroupMemsChanged As Boolean
        Dim GroupMemsSaved As Boolean
        Dim KeepSettings As Boolean
        Dim AllowConflicts As Boolean
        Dim AutoNumType As Integer
        Dim FirstAutoCode As String
        Dim Response As Integer
        Dim SlotPos As Integer
        Dim CardNumInst As Integer
        Dim CardTypeInst As Integer
        Dim CardRec As dbSerialCard = Nothing
        Dim CodeListBoxes As List(Of String) = Nothing
        Dim LockdownBoxes As List(Of String) = Nothing
        Dim ExtSuperBoxes As List(Of String) = Nothing
        Dim GroupMemBoxes As List(Of String) = Nothing
        Dim NewChannels As List(Of ChannelItem) = Nothing
        Dim AllNewChannels As List(Of ChannelItem) = Nothing
        Dim CardDic As Dictionary(Of Integer, dbSerialCard) = Nothing

        Try
            'init
            Fail = False
            UpdateLiveData = False
            MsgShown = False
            AutoCodeError = False
            CodeListChanged = False
            CodeListSaved = False
            LockdownChanged = False
            LockdownSaved = False
            ExtSuperChanged = False
            ExtSuperSaved = False
            GroupMemsChanged = False
            GroupMemsSaved = False
            AutoNumSaved = False

            'complete any pending edits
            Me.dg1.CurrentCell = Nothing

            ' With no pending changes nothing is written, and the Finally block just clears the
            ' changed state.
            If (Me.m_InfoChanged) Then
                'continue only if changes need to be performed

                If (NotifyOnly) Then
                    'the notify is requesting

                    Fail = True

                    MsgShown = True

                    Msg = "Changes to cards must be applied or canceled before continuing."
                    MsgBox(Msg, MsgBoxStyle.Exclamation, "Apply Card Changes")

                Else
                    ' An empty MAC fails without a message, which lets cmdApply_Click show its
                    ' generic error.
                    If (Len(Me.m_MacNum) = 0) Then
                        'some form of error

                        Fail = True

                    Else
                        'start and process changes

                        KeepSettings = Me.chkKeepSettings.Checked

                        AutoNumType = 0
                        FirstAutoCode = ""
                        AllowConflicts = False

                        If (Not Fail) Then
                            ' The values passed here are the ones set just above. On failure,
                            ' Response is set to Yes directly, so the save carries on with auto
                            ' numbering turned off instead of stopping.
                            If (Not Me.SaveAutoNumValues(AutoNumType, FirstAutoCode, AllowConflicts)) Then
                                'subroutine should post the error

                                Response = MsgBoxResult.Yes

                                If (Response = MsgBoxResult.Yes) Then
                                    'continue without auto numbering

                                    AutoNumSaved = False
                                    AutoNumType = 0
                                    FirstAutoCode = ""
                                    AllowConflicts = False

                                Else
                                    Fail = True
                                    MsgShown = True
                                End If
                            End If

                            'continue only if no fail and card changes exist
                            If (Not Fail And Me.m_CardsChanged) Then
                                Me.Cursor = Cursors.WaitCursor

                                ' Stored records are read fresh so each row is compared with the
                                ' database, not with what the grid showed at load time.
                                If (Not dbAccess.SerialCards_GetAllForBox(Me.m_MacNum, CardDic)) Then
                                    'error

                                    Fail = True
                                Else
                                    AllNewChannels = New List(Of ChannelItem)

                                    'changes must be made
                                    If (Not dbAccess.Transaction_MultiBegin()) Then
                                        'error

                                        Fail = True
                                    Else
                                        'transaction begun

                                        'loop through and process all changes
                                        Try
                                            ' Each row gets its own transaction within the
                                            ' multi-transaction, so one slot's failure rolls back
                                            ' only that slot; Fail is set and the remaining rows
                                            ' are still processed.
                                            For Each Row As DataGridViewRow In Me.dg1.Rows
                                                Try
                                                    'setup
                                                    TransName = ""
                                                    ' Every per-row value is reset first, so nothing
                                                    ' from an earlier row, such as a stored card record
                                                    ' or transaction name, carries into this one.
                                                    Success = True
                                                    CodeListChanged = False
                                                    LockdownChanged = False
                                                    ExtSuperChanged = False
                                                    GroupMemsChanged = False
                                                    NewChannels = Nothing
                                                    SlotPos = 0
                                                    CardRec = Nothing
                                                    CardNumInst = 0
                                                    CardTypeInst = 0

                                                    'get card number
                                                    SlotPos = CInt(Row.Cells(ColCard).Value)

                                                    'only attempt to set new data if cards are indicated to be supported here
                                                    If (SlotPos < 1 Or SlotPos > Me.m_NumCardSlots) Then
                                                        'error

                                                        Success = False
                                                    Else
                                                        'store slot
                                                        SlotPos -= 1

                                                        'get the programmed card type from the grid
                                                        CardNumInst = CInt(Row.Cells(ColType).Value)

                                                        'get the stored record for this slot if any
                                                        If (Not CardDic Is Nothing) Then
                                                            'card list for this box is retrieved

                                                            If (CardDic.ContainsKey(SlotPos)) Then
                                                                ' The grid's 1-based card number was already turned
                                                                ' into the 0-based slot key, so card 1 reads key 0.
                                                                CardRec = CardDic.Item(SlotPos)
                                                                CardTypeInst = CardRec.CardType
                                                            End If
                                                        End If

                                                        ' Rows whose programmed type equals the stored type
                                                        ' are skipped, so re-applying unchanged rows writes
                                                        ' nothing. With no stored record the stored type
                                                        ' counts as 0, so a slot left empty is also skipped.
                                                        If (CardNumInst <> CardTypeInst) Then
                                                            'card type must be changed

                                                            If (CardRec Is Nothing) Then
                                                                'create new item for insert

                                                                CardRec = New dbSerialCard
                                                                ' A slot with no stored record gets a new one with
                                                                ' nothing detected; SerialCards_AddEdit handles both
                                                                ' the insert and the update case.
                                                                CardRec.MacNum = Me.m_MacNum
                                                                CardRec.CardNum = SlotPos
                                                                CardRec.DetectedType = 0
                                                            End If

                                                            'always set the new number
                                                            CardRec.CardType = CardNumInst

                                                            ' Transaction_Begin returns the transaction name,
                                                            ' which the row's Catch uses for a named rollback.
                                                            If (Not dbAccess.Transaction_Begin(TransName)) Then
                                                                'error

                                                                Success = False
                                                            Else
                                                                'transaction begun

                                                                'insert/update database record
                                                                If (Success) Then
                                                                    If (Not dbAccess.SerialCards_AddEdit(CardRec)) Then
                                                                        'error

                                                                        Success = False
                                                                    End If
                                                                End If

                                                                'init the card's dependent resources
                                                                If (Success) Then
                                                                    ' The card record is written first, then its
                                                                    ' dependent records are brought in line with the new
                                                                    ' type; both are in the same transaction so they
                                                                    ' commit together.
                                                                    If (Not Me.InitCardResources(KeepSettings, SlotPos, CardNumInst, _
                                                                                                 CodeListChanged, LockdownChanged, ExtSuperChanged, _
                                                                                                 GroupMemsChanged, NewChannels)) Then
                                                                        'error

                                                                        Success = False
                                                                    End If
                                                                End If

                                                                'flag the box for an update to service the card change
                                                                If (Success) Then
                                                                    If (Not dbAccess.Boxes_SetUpdateRequired(True, Me.m_MacNum)) Then
                                                                        'error

                                                                        Success = False
                                                                    End If
                                                                End If

                                                                'flag dependent updates once
                                                                If (Success And (CodeListChanged And Not CodeListSaved)) Then
                                                                    ' The Saved flags ensure each device-condition
                                                                    ' update runs once per save, even when several slots
                                                                    ' change the same list; the box list it returns is
                                                                    ' posted to the main form at the end.
                                                                    If (Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.CodeList, CodeListBoxes)) Then Success = False
                                                                End If

                                                                If (Success And (LockdownChanged And Not LockdownSaved)) Then
                                                                    If (Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.LockdownList, LockdownBoxes)) Then Success = False
                                                                End If

                                                                If (Success And (ExtSuperChanged And Not ExtSuperSaved)) Then
                                                                    If (Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.ExtSuperList, ExtSuperBoxes)) Then Success = False
                                                                End If

                                                                If (Success And (GroupMemsChanged And Not GroupMemsSaved)) Then
                                                                    If (Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DevConditionTypes.GroupMemList, GroupMemBoxes)) Then Success = False
                                                                End If

                                                                ' A failure at any step rolls back this slot's card
                                                                ' record and all of its dependent changes together.
                                                                If (Not Success) Then
                                                                    'back off
                                                                    dbAccess.Transaction_Rollback()
                                                                Else
                                                                    If (Not dbAccess.Transaction_Commit()) Then
                                                                        'error

                                                                        Success = False
                                                                    Else
                                                                        'success

                                                                        'reinit transaction name for future use
                                                                        TransName = ""

                                                                        'indicate live data must be updated
                                                                        UpdateLiveData = True

                                                                        ' The Saved flags are set only after a successful
                                                                        ' commit, so a list whose row was rolled back is
                                                                        ' flagged again by the next row that changes it.
                                                                        If (CodeListChanged) Then CodeListSaved = True
                                                                        If (LockdownChanged) Then LockdownSaved = True
                                                                        If (ExtSuperChanged) Then ExtSuperSaved = True
                                                                        If (GroupMemsChanged) Then GroupMemsSaved = True

                                                                        'collect new channels for auto numbering
                                                                        If (Not NewChannels Is Nothing) Then
                                                                            ' New channels are collected only from committed
                                                                            ' slots, so auto numbering never targets channels
                                                                            ' that were rolled back.
                                                                            If (NewChannels.Count > 0) Then AllNewChannels.AddRange(NewChannels)
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                Catch ex As Exception
                                                    ' An exception fails only this row; the loop carries
                                                    ' on with the next slot, and Finally turns the row
                                                    ' failure into an overall Fail.
                                                    Success = False

                                                    dbAccess.Transaction_Rollback(TransName)

                                                    Trace.WriteLine(ex.ToString())
                                                Finally
                                                    If (Not Success) Then
                                                        Fail = True
                                                    End If
                                                End Try
                                            Next
                                        Catch ex As Exception
                                            Fail = True

                                            Trace.WriteLine(ex.ToString())
                                        Finally
                                            'always cleanup the multi transaction
                                            If (Not dbAccess.Transaction_MultiEnd()) Then
                                                'failure here turns off everything

                                                Fail = True

                                                ' When the multi-transaction cannot be ended, none
                                                ' of the changes are treated as saved: live-data and
                                                ' auto-number notices are dropped and the save
                                                ' reports failure.
                                                UpdateLiveData = False
                                                AutoNumSaved = False

                                            Else
                                                'should be done -- consider the updates and autonum

                                                'indicate update is required for live data if anything changed
                                                If (UpdateLiveData) Then frmMaine.DefInstance.SetUpdateRequired(True, Me.m_MacNum)

                                                'update all indicated list changes
                                                If (CodeListSaved) Then frmMaine.DefInstance.SetListUpdateRequired(True, CodeListBoxes)
                                                ' Each notice goes to the boxes returned when the
                                                ' matching device condition was flagged.
                                                If (LockdownSaved) Then frmMaine.DefInstance.SetListUpdateRequired(True, LockdownBoxes)
                                                If (ExtSuperSaved) Then frmMaine.DefInstance.SetListUpdateRequired(True, ExtSuperBoxes)
                                                If (GroupMemsSaved) Then frmMaine.DefInstance.SetListUpdateRequired(True, GroupMemBoxes)

                                                'auto dial codes are only created if card data was saved
                                                If (PerformAutoNum And UpdateLiveData) Then
                                                    'all changes are now complete

                                                    If (Not Me.PerformAutoNumber(AutoNumType, FirstAutoCode, AllowConflicts, AllNewChannels, SkippedPAG)) Then
                                                        'some auto code error

                                                        AutoCodeError = True

                                                    ElseIf (SkippedPAG) Then
                                                        'codes skipped

                                                        AutoCodeError = True
                                                    End If
                                                End If
                                            End If
                                        End Try

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            'notify logic depends on prior steps
            Return (Not Fail)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        Finally
            ' The changed state is cleared only on full success, so after a failure Apply and
            ' Cancel stay enabled for another attempt.
            If (Not Fail) Then
                'clear the flag, but not if access remains pending
                Call SetChangedState(False)
            End If

            ' The main display is refreshed whenever anything was saved, but the system-wide
            ' conflict check runs only after card data changed.
            If (UpdateLiveData Or AutoNumSaved) Then
                'info to post is present

                Call frmMaine.DefInstance.RefreshDisplay(False, False, True, True)

                'if something changed, post whether any conflicts exist for this system
                If (UpdateLiveData) Then Call CheckForAllConflicts(Me, True, False, AnyConf)
            End If

            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Overload for changes that do not involve the grid; it never sets m_CardsChanged.
    ''' </summary>
    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
        Try
            Return SetChangedState(ChangedState, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Passes the pending state to the main form and enables Apply and Cancel only while changes
    ''' are pending. Detect is always disabled for a sample device, and for a real device it is
    ''' disabled while changes are pending. m_CardsChanged is set only when ForCards is True and
    ''' cleared whenever the state is cleared, so a later non-card change leaves an earlier card
    ''' change flagged.
    ''' </summary>
    Private Function SetChangedState(ByVal ChangedState As Boolean, ByVal ForCards As Boolean) As Boolean
        Try
            'set the state

            'NOTE: there is no point in allowing detection to be performed on a sample device

            Call frmMaine.DefInstance.SetChangesPending(ChangedState)
            Me.cmdCancel.Enabled = ChangedState
            Me.cmdApply.Enabled = ChangedState

            If (VoipDeviceInfo.DeviceInfo.IsSampleDevice(Me.m_MacNum)) Then
                'sample device - disable detection

                Me.cmdDetect.Enabled = False

            Else
                'real device - enable detection only if not changed

                Me.cmdDetect.Enabled = (Not ChangedState)
            End If

            Me.m_InfoChanged = ChangedState

            If (ChangedState) Then
                If (ForCards) Then Me.m_CardsChanged = True
            Else
                Me.m_CardsChanged = False
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Picks the large or small Apply and Cancel images according to the scaler's current factor;
    ''' it runs again on every rescale.
    ''' </summary>
    Private Sub SetupButtonImages()
        Try
            'change the icons based on the scaler
            If (Me.m_Scaler.UseLargeImages) Then
                'use large icons

                Me.cmdApply.Image = My.Resources.ApplyLarge
                Me.cmdCancel.Image = My.Resources.CancelLarge

            Else
                'use small icons

                Me.cmdApply.Image = My.Resources.ApplySmall
                Me.cmdCancel.Image = My.Resources.CancelSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Sets the first-code label to match the selected numbering type. Visibility is driven by the
    ''' local Vis, fixed at False, so the first-code controls stay hidden and the allow-conflicts
    ''' box is always unchecked here.
    ''' </summary>
    Private Function SetupForAutoNumType() As Boolean
        'set labels based on the current auto numbering type

        Try
            Select Case GetAutoNumType()
                Case 1
                    'absolute

                    Me.lblFirstAutoCode.Text = "Card 1 Port 1 Code:"

                Case 2
                    'sequential

                    Me.lblFirstAutoCode.Text = "Next Dial Code"

                Case Else
                    'disabled

                    Me.lblFirstAutoCode.Text = "Dial Code"
            End Select

            Dim Vis As Boolean = False

            Me.lblFirstAutoCode.Visible = Vis
            Me.txtFirstAutoCode.Visible = Vis
            Me.chkAllowConflicts.Visible = Vis

            If (Not Vis) Then
                'force conflicts to false

                Me.chkAllowConflicts.Checked = False
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds everything that depends on the device: it resets the device fields, reads the box
    ''' for its type, version and slot count, loads its feature set, refills the programmed-type
    ''' combo list and creates one empty row per slot. A failure to read the box or features returns
    ''' False, but the grid is still rebuilt with what was obtained. The Finally block captures the
    ''' column's item list into m_DefComboItems on every path.
    ''' </summary>
    Private Function SetupForDevice() As Boolean
        Dim Success As Boolean
        Dim CardNum As Integer
        Dim CardDef As CardItem
        Dim CardType As Integer
        Dim CardTypeDef As TypeItem
        Dim Row As DataGridViewRow
        Dim FeatList As List(Of FeatureTypes)
        Dim box As VoipDataAccess.DataItems.dbBox = Nothing
        Dim ComboCol As DataGridViewComboBoxColumn = Nothing
        Dim CardList As List(Of CardItem) = Nothing

        Try
            Success = True
            Me.m_DevType = -1
            Me.m_NumCardSlots = 0
            Me.m_DefComboItems = Nothing
            Me.m_FeatSet = Nothing
            ' The version starts at the default so PerformAutoNumber always has a version, even if
            ' the box cannot be read.
            Me.m_VersObj = VersFuncs.DefaultVersion()  'initially to default so it is always set

            'init the set
            If (Me.m_ValidTypes Is Nothing) Then
                'init
                Me.m_ValidTypes = New HashSet(Of Integer)
            Else
                ' All rows are cleared along with the valid types, so a failed box read leaves an
                ' empty grid rather than rows for a different device.
                Me.m_ValidTypes.Clear()
            End If

            'clear any serial cards at this stage
            Me.dg1.Rows.Clear()

            'get the box for all this info
            If (Not dbAccess.Boxes_GetItem(box, Me.m_MacNum)) Then
                'error

                Success = False

            Else
                'success

                Me.m_DevType = box.DevType
                ' Slots are counted only for a device type that has serial cards and card info,
                ' using the box's maximum channel count; otherwise the count stays 0 and no rows
                ' are created.
                Me.m_VersObj = box.GetVersion()

                'calc the number of card slots based on the channels
                If (DEVINFO(Me.m_DevType).HasSerialCards AndAlso DEVINFO(Me.m_DevType).CardInfo IsNot Nothing) Then
                    'valid card info object acquired

                    'NOTE: box.Channels is the max channels supported
                    Me.m_NumCardSlots = VoipDeviceInfo.VCSDevice.VCSCardInfo.GetNumCards(box.Channels)
                End If
            End If

            'setup the feat set
            FeatList = DeviceInfo.GetFeatureTypesForGroup(FeatureGroups.VPH)

            ' A failed feature read leaves the set as returned and marks the setup failed; the
            ' rest of the setup still runs.
            If (Not dbAccess.Features_GetDeviceSet(Me.m_FeatSet, Me.m_MacNum, FeatList, False)) Then
                'error - leave set to default
                Success = False
            End If

            'setup the card combos to match the device
            ComboCol = DirectCast(Me.dg1.Columns(ColType), DataGridViewComboBoxColumn)

            ' The list is refilled from scratch on every call, so choices from an earlier device
            ' never remain.
            ComboCol.Items.Clear()

            'set the none first
            CardTypeDef = New TypeItem
            CardTypeDef.CardType = 0
            CardTypeDef.Description = NONE_TEXT
            ComboCol.Items.Add(CardTypeDef)
            ' 0, shown as NONE_TEXT, is always first and always valid, so any slot can be emptied
            ' and Match can reset a slot to none.
            Me.m_ValidTypes.Add(0)   'always an option

            'get all the valid cards based on device type
            If (Me.m_DevType >= 0 And Me.m_NumCardSlots > 0) Then
                'device is of known type and has card slots

                CardList = DEVINFO(Me.m_DevType).CardInfo.GetItems()

                If (Not CardList Is Nothing) Then
                    'cards exist in list

                    If (CardList.Count > 0) Then
                        'cards present for device

                        For Each CardDef In CardList
                            CardType = CInt(CardDef.CardType)

                            ' Types 0 and 1 are left out: 0 is already listed as none, and 1 is
                            ' the unknown type that Match and LoadData treat specially.
                            If (CardType <> 0 And CardType <> 1) Then
                                'ignore none and unknown card types

                                CardTypeDef = New TypeItem
                                CardTypeDef.CardType = CardType
                                CardTypeDef.Description = CardDef.Description
                                ComboCol.Items.Add(CardTypeDef)
                                Me.m_ValidTypes.Add(CardType)
                            End If
                        Next CardDef
                    End If
                End If
            End If

            'setup each card slot for the device - default settings
            If (Me.m_NumCardSlots > 0) Then
                ' Rows are numbered from 1 in the Card column; LoadData and SaveData subtract 1 to
                ' get the stored slot key.
                For CardNum = 1 To Me.m_NumCardSlots
                    'add the default
                    Row = New DataGridViewRow
                    Row.CreateCells(Me.dg1)

                    Row.Cells(ColCard).Value = CardNum
                    Row.Cells(ColType).Value = 0
                    Row.Cells(ColDetect).Value = NONE_TEXT
                    Row.Cells(ColDetect).Tag = 0
                    Row.Cells(ColStatus).Value = ""

                    Me.dg1.Rows.Add(Row)
                Next CardNum
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False

        Finally
            ' The column's item list is captured even after a failure so that LoadData always has
            ' a list to restore cells from.
            If (ComboCol Is Nothing) Then
                Me.m_DefComboItems = Nothing
            Else
                Me.m_DefComboItems = ComboCol.Items
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds the four columns in the order the Col constants expect, with sorting, row adding and
    ''' deleting, and row resizing disabled, so row position and card number stay matched. The
    ''' programmed column binds TypeItem values as integers. The selection colours equal the normal
    ''' ones, so selecting a cell does not hide the status colours from LoadData. Assigning True to
    ''' the function name sets the value returned when the Try block ends without error.
    ''' </summary>
    Private Function SetupGridColumns() As Boolean
        Try
            Dim tcol As DataGridViewTextBoxColumn
            Dim combocol As DataGridViewComboBoxColumn

            SetupGridColumns = True

            'init
            Me.dg1.Rows.Clear()
            Me.dg1.Columns.Clear()
            Me.dg1.AutoGenerateColumns = False
            Me.dg1.AllowUserToResizeRows = False
            Me.dg1.AllowUserToAddRows = False
            Me.dg1.AllowUserToDeleteRows = False
            Me.dg1.MultiSelect = False
            Me.dg1.RowHeadersVisible = False
            Me.dg1.SelectionMode = DataGridViewSelectionMode.CellSelect

            'reset the grid defaults explicitly for the browse and select states
            Me.dg1.DefaultCellStyle.ForeColor = SystemColors.ControlText
            Me.dg1.DefaultCellStyle.SelectionForeColor = SystemColors.ControlText

            Me.dg1.DefaultCellStyle.BackColor = SystemColors.Window
            Me.dg1.DefaultCellStyle.SelectionBackColor = SystemColors.Window

            'column 0: card
            tcol = New DataGridViewTextBoxColumn

            tcol.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            tcol.FillWeight = 30
            ' The minimum width is scaled by the current factor, so the Card column stays readable
            ' at higher DPI settings.
            tcol.MinimumWidth = Me.m_Scaler.ScaleWidthByCurrent(60) 'scale 60 low res
            tcol.SortMode = DataGridViewColumnSortMode.NotSortable

            tcol.HeaderText = "Card"
            tcol.ValueType = GetType(Integer)
            tcol.ReadOnly = True

            Me.dg1.Columns.Add((tcol))

            combocol = New DataGridViewComboBoxColumn

            combocol.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            combocol.FillWeight = 100
            combocol.SortMode = DataGridViewColumnSortMode.NotSortable

            combocol.HeaderText = "Programmed"
            ' The drop-down button appears only on the current cell, so the other rows show plain
            ' type text.
            combocol.DisplayStyleForCurrentCellOnly = True
            combocol.ValueType = GetType(Integer)
            combocol.DisplayMember = "Description"
            combocol.ValueMember = "CardType"

            Me.dg1.Columns.Add((combocol))

            tcol = New DataGridViewTextBoxColumn

            tcol.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            tcol.FillWeight = 100
            tcol.SortMode = DataGridViewColumnSortMode.NotSortable

            tcol.HeaderText = "Detected"
            tcol.ValueType = GetType(String)
            tcol.ReadOnly = True

            Me.dg1.Columns.Add((tcol))

            tcol = New DataGridViewTextBoxColumn

            tcol.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            tcol.FillWeight = 100
            tcol.SortMode = DataGridViewColumnSortMode.NotSortable

            tcol.HeaderText = "Status"
            tcol.ValueType = GetType(String)
            tcol.ReadOnly = True

            Me.dg1.Columns.Add((tcol))
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

End Class
