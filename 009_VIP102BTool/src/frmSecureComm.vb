' Dialog that lets the user choose, device by device, whether communication is secured, and also
' set the global secure, auto-secure, ask-to-unsecure and legacy options. On load it reads the
' stored settings into the check boxes, then fills grid dg1 with one row per device from
' dbAccess.Boxes_GetAll, with a status image derived from the global flag and the row's own flag.
' The m_IgnoreClicks flag is shared by every handler: code that changes check boxes or cells
' itself sets it first, so the change handlers skip their prompts and redraws. OK writes the
' changed rows inside a database transaction, saves the settings, and closes the form only if all
' of that succeeds.
Option Strict On
Option Explicit On

Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo

''' <summary>
''' Grid column colSecure holds each device's effective secure flag, with the stored flag in its
''' Tag. colStatus holds the image, with its image value in the Tag.
''' </summary>
Friend Class frmSecureComm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The image values are stored in status cell Tags and also serve as the status sort keys, so
    ''' their order matters: NONE 0 &lt; WARN 1 &lt; LOCK 2 &lt; LOCK_FIXED 3.
    ''' </summary>
    Private Const IMAGE_NONE As Integer = 0
    Private Const IMAGE_WARN As Integer = 1
    Private Const IMAGE_LOCK As Integer = 2
    ''' <summary>
    ''' Used only as a Tag, for rows whose device type always requires secure comm.
    ''' GetImageFromValue has no case for it, so those rows are drawn by passing IMAGE_LOCK instead.
    ''' </summary>
    Private Const IMAGE_LOCK_FIXED As Integer = 3
    Private m_ImageNone As System.Drawing.Image
    Private m_ImageWarn As System.Drawing.Image
    Private m_ImageLock As System.Drawing.Image
    ''' <summary>
    ''' Set by CacheImages to match the chosen image size, and applied to each row in LoadDevices.
    ''' </summary>
    Private m_MinRowHeight As Integer
    ''' <summary>
    ''' While True, the CheckedChanged and CellValueChanged handlers do nothing. This keeps
    ''' programmatic updates from raising prompts or redrawing images twice.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    Private m_Scaler As GuiScaler = New GuiScaler
    ''' <summary>
    ''' Background and selection colour for the status cell of read-only rows, so these rows look
    ''' the same whether or not they are selected.
    ''' </summary>
    Private ReadOnly FIXED_COLOR As Color = Color.Gainsboro

    ''' <summary>
    ''' Values of the auto-secure and ask settings as loaded. SaveData compares against them to
    ''' detect a change. The True initial values are replaced in InitializeSettings.
    ''' </summary>
    Private m_CurrAutoState As Boolean = True
    Private m_CurrAskState As Boolean = True

    ''' <summary>
    ''' Passes the scaling factor on to m_Scaler, so its later width scaling and image-size choice
    ''' use the factor applied to this form.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            m_Scaler.AdjustCurrentFactor(factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmSecureComm_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            ' The setup steps set chkSecure and chkAutoSecure, which would otherwise run their
            ' handlers and prompt the user. The Finally block clears the flag even when a step
            ' throws.
            m_IgnoreClicks = True
            Me.Icon = My.Resources.LockIcon
            ' The order is required: CacheImages sets the images and row height that LoadDevices
            ' uses. InitializeSettings sets chkSecure, which LoadDevices reads to pick each row's
            ' image.
            CacheImages()
            InitializeSettings()
            SetupDeviceList()
            LoadDevices()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try

            ' Only the dialog result is set. Nothing done earlier in this form, such as cmdClear's
            ' immediate database call, is undone.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            ' The dialog stays open when saving fails, so the user can retry or cancel.
            If SaveData() = True Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Else
                MsgBox("Security settings could not be modified at this time.", vbExclamation, "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checks every editable row that is not already checked. Read-only rows, which are always
    ''' secured, are skipped.
    ''' </summary>
    Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click
        Try
            Dim MainState As Boolean

            ' The flag is set so that CellValueChanged does not fire a second redraw for each row.
            ' SetRowImage is called directly in the loop instead.
            m_IgnoreClicks = True

            ' Clearing the current cell leaves no checkbox cell in edit mode while the loop
            ' rewrites the values.
            dg1.CurrentCell = Nothing

            MainState = chkSecure.Checked

            For Each dgRow As DataGridViewRow In dg1.Rows
                ' Only rows whose value actually changes are touched and redrawn.
                If dgRow.Cells(colSecure.Name).ReadOnly = False AndAlso _
                 CBool(dgRow.Cells(colSecure.Name).Value) = False Then
                    dgRow.Cells(colSecure.Name).Value = True
                    SetRowImage(dgRow, MainState)
                End If
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of cmdAll_Click: unchecks every editable row that is currently checked, and redraws
    ''' only those rows.
    ''' </summary>
    Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click
        Try
            Dim MainState As Boolean

            m_IgnoreClicks = True

            dg1.CurrentCell = Nothing

            MainState = chkSecure.Checked

            For Each dgRow As DataGridViewRow In dg1.Rows
                If dgRow.Cells(colSecure.Name).ReadOnly = False AndAlso _
                 CBool(dgRow.Cells(colSecure.Name).Value) = True Then
                    dgRow.Cells(colSecure.Name).Value = False
                    SetRowImage(dgRow, MainState)
                End If
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            ' This runs at once, outside the transaction used by SaveData. The button disables
            ' itself only when the call reports success, so after a failure it stays enabled and
            ' can be retried.
            If dbAccess.Boxes_ClearAllAskedUnsecure = True Then
                cmdClear.Enabled = False
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides the related controls. While the form is loading, InitializeSettings calls
    ''' SetupForAutoSecure itself because this handler is suppressed.
    ''' </summary>
    Private Sub chkAutoSecure_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoSecure.CheckedChanged
        Try
            If m_IgnoreClicks = False Then
                SetupForAutoSecure()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Changing the global flag offers to apply it to every editable row. Yes sets each row to the
    ''' new state. No keeps the row values but still redraws the images, because the warning image
    ''' depends on the global flag. Cancel puts the check box back.
    ''' </summary>
    Private Sub chkSecure_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSecure.CheckedChanged
        If m_IgnoreClicks = False Then
            Try
                Dim MsgText As String
                Dim MsgTitle As String
                Dim MsgResult As Integer
                Dim MainState As Boolean

                m_IgnoreClicks = True

                dg1.CurrentCell = Nothing

                'this control is not multi-state
                MainState = chkSecure.Checked

                ' With an empty grid there is nothing to ask about, so the new global value is
                ' simply kept.
                If dg1.Rows.Count > 0 Then
                    If MainState = True Then
                        MsgTitle = "Secure Existing Devices"
                        MsgText = "Enable secure communications with all existing devices?"
                    Else
                        MsgTitle = "Unsecure Existing Devices"
                        MsgText = "Disable secure communications with all existing devices?"
                    End If

                    ' Cancel undoes the click. Yes sets every editable row to the new state. No,
                    ' or any other result, falls through to Case Else.
                    MsgResult = MsgBox(MsgText, vbQuestion Or vbCritical Or vbYesNoCancel, MsgTitle)

                    Select Case MsgResult
                        Case MsgBoxResult.Cancel
                            chkSecure.Checked = Not MainState
                        Case MsgBoxResult.Yes
                            For Each dgRow As DataGridViewRow In dg1.Rows
                                If dgRow.Cells(colSecure.Name).ReadOnly = False Then
                                    dgRow.Cells(colSecure.Name).Value = MainState

                                    SetRowImage(dgRow, MainState)
                                End If
                            Next
                        Case Else
                            For Each dgRow As DataGridViewRow In dg1.Rows
                                If dgRow.Cells(colSecure.Name).ReadOnly = False Then
                                    SetRowImage(dgRow, MainState)
                                End If
                            Next
                    End Select

                End If

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            Finally
                m_IgnoreClicks = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Runs when the user edits a single secure checkbox. The guard skips programmatic changes and
    ''' header-row events (RowIndex -1), then redraws that row's image against the current global
    ''' flag.
    ''' </summary>
    Private Sub dg1_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dg1.CellValueChanged
        Try
            If m_IgnoreClicks = False AndAlso _
             e.ColumnIndex = colSecure.Index AndAlso e.RowIndex >= 0 Then

                Dim dgRow As DataGridViewRow = dg1.Rows(e.RowIndex)

                SetRowImage(dgRow, chkSecure.Checked)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' A checkbox edit stays pending until the cell is committed. Committing on the first dirty
    ''' change makes CellValueChanged fire as soon as the box is clicked, not only when focus leaves
    ''' the cell.
    ''' </summary>
    Private Sub dg1_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dg1.CurrentCellDirtyStateChanged
        Try
            If dg1.IsCurrentCellDirty Then
                dg1.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The IP and status columns sort by their Tag values, not by the values shown. All other
    ''' columns leave Handled False and use the grid's default comparison.
    ''' </summary>
    Private Sub dg1_SortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles dg1.SortCompare
        Try
            Dim dgCellText1 As String
            Dim dgCellText2 As String
            Dim dgCellNumb1 As Integer
            Dim dgCellNumb2 As Integer

            Select Case e.Column.Name

                Case colIP.Name
                    ' The IP Tag holds the sequence string built by DeviceSupport.BuildIPSeq, so
                    ' rows with an undefined address, whose text is blanked, still sort by their
                    ' original address.
                    dgCellText1 = CStr(dg1.Rows(e.RowIndex1).Cells(colIP.Name).Tag)
                    dgCellText2 = CStr(dg1.Rows(e.RowIndex2).Cells(colIP.Name).Tag)
                    e.SortResult = String.Compare(dgCellText1, dgCellText2)
                    e.Handled = True

                Case colStatus.Name
                    ' Status Tags are image values, so an ascending sort orders rows as blank,
                    ' warning, lock, and then fixed lock.
                    dgCellNumb1 = CInt(dg1.Rows(e.RowIndex1).Cells(colStatus.Name).Tag)
                    dgCellNumb2 = CInt(dg1.Rows(e.RowIndex2).Cells(colStatus.Name).Tag)
                    e.SortResult = dgCellNumb1.CompareTo(dgCellNumb2)
                    e.Handled = True

            End Select

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the large or small image set, with a matching minimum row height of 36 or 20. The
    ''' blank images come from icon resources, so they are converted with ToBitmap to be stored as
    ''' Images.
    ''' </summary>
    Private Function CacheImages() As Boolean
        Try
            If m_Scaler.UseLargeImages = True Then
                m_ImageNone = My.Resources.BlankIconLarge.ToBitmap
                m_ImageWarn = My.Resources.ErrorInfoLarge
                m_ImageLock = My.Resources.LockClosedLarge
                m_MinRowHeight = 36
            Else
                m_ImageNone = My.Resources.BlankIconSmall.ToBitmap
                m_ImageWarn = My.Resources.ErrorInfoSmall
                m_ImageLock = My.Resources.LockClosedSmall
                m_MinRowHeight = 20
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Worked cases: a row that is secured gets LOCK whatever the global flag. A row that is not
    ''' secured gets WARN if the global flag is on, and NONE if it is off.
    ''' </summary>
    Private Function GetImageValue(ByVal MainState As Boolean, _
     ByVal ItemState As Boolean) As Integer
        '' This consolidates the logic for representing what comes out as the locked status image

        Dim ImgResult As Integer = IMAGE_NONE
        If ItemState = True Then
            'child state - always a locked icon 
            ImgResult = IMAGE_LOCK

        Else
            Select Case MainState
                Case True
                    ImgResult = IMAGE_WARN
                Case False
                    ImgResult = IMAGE_NONE
            End Select
        End If
        Return ImgResult
    End Function

    ''' <summary>
    ''' Any value other than WARN or LOCK, including IMAGE_LOCK_FIXED, gives the blank image.
    ''' </summary>
    Private Function GetImageFromValue(ByVal ImageValue As Integer) As System.Drawing.Image
        ''return appropriate image, default to blank if not found

        Dim RetImage As System.Drawing.Image = m_ImageNone
        Try
            Select Case ImageValue
                Case IMAGE_WARN
                    RetImage = m_ImageWarn
                Case IMAGE_LOCK
                    RetImage = m_ImageLock
                Case Else
                    RetImage = m_ImageNone
            End Select

            Return RetImage
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetImage
        End Try
    End Function

    ''' <summary>
    ''' Fills the check boxes from USE_SECURE_COMM and the stored boolean settings, and keeps the
    ''' loaded auto and ask values for the comparison in SaveData.
    ''' </summary>
    Private Function InitializeSettings() As Boolean
        Try
            chkSecure.Checked = USE_SECURE_COMM
            chkLegacyComm.Visible = True
            chkLegacyComm.Checked = modRegSettings.GetBoolFromReg(REG_KEY_LEGACY_COMM, REG_DEF_LEGACY_COMM)

            m_CurrAutoState = modRegSettings.GetBoolFromReg(REG_KEY_AUTO_SECURE, REG_DEF_AUTO_SECURE)
            m_CurrAskState = modRegSettings.GetBoolFromReg(REG_KEY_ASK_TO_UNSECURE, REG_DEF_ASK_TO_UNSECURE)

            chkAutoSecure.Checked = m_CurrAutoState

            ' SetupForAutoSecure forces chkAskToUnsecure to checked. The stored ask value must
            ' therefore be assigned after this call, or it would be overwritten.
            SetupForAutoSecure()

            chkAskToUnsecure.Checked = m_CurrAskState
            ' The clear button starts enabled only when dbAccess reports at least one device
            ' marked as asked-unsecure.
            cmdClear.Enabled = dbAccess.Boxes_AnyAskedUnsecure

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds every grid row off-screen and adds them in one AddRange call. A bad device record
    ''' sets the result to False but does not stop the other rows from loading. The Finally block
    ''' always shows the grid, updates the buttons and restores the previous ignore flag.
    ''' </summary>
    Private Function LoadDevices() As Boolean
        Dim OldIgnoreFlag As Boolean

        Try
            Dim RetBool As Boolean = True
            Dim MacAddr As String
            Dim Name As String
            Dim TypeDesc As String
            Dim IPAddr As String
            Dim SecuredComm As Boolean
            Dim AlwaysSecureComm As Boolean
            Dim SaveUseSecureComm As Boolean
            Dim ImgValue As Integer
            Dim SortSeq As String
            Dim DevType As Integer
            Dim dgRow As DataGridViewRow
            Dim dgStyle As DataGridViewCellStyle
            Dim dgRows As List(Of DataGridViewRow)
            Dim MainSecureComm As Boolean
            Dim PlatformTag As String

            RetBool = True
            ' The caller's flag is saved and restored, not cleared, so calling this from Load,
            ' which has already set the flag, leaves it True for the rest of Load.
            OldIgnoreFlag = m_IgnoreClicks

            m_IgnoreClicks = True
            dg1.Visible = False

            MainSecureComm = chkSecure.Checked

            ' AllowUserToAddRows is turned off so the grid has no blank new-row line, which
            ' SaveData's loop would otherwise read as a device.
            dg1.Rows.Clear()
            dg1.AllowUserToAddRows = False

            Dim dbBoxList As List(Of dbBox) = Nothing
            Dim dbDevTypes As Dictionary(Of Integer, dbDevType) = Nothing

            Call dbAccess.DevTypes_GetAll(dbDevTypes)

            Dim bc As BoxConditions = New BoxConditions
            bc.ExcludeSample = True


            ' A failed read makes the function return False with an empty grid. An empty list is
            ' not an error.
            If dbAccess.Boxes_GetAll(dbBoxList, bc) = False Then
                RetBool = False
            ElseIf dbBoxList.Count = 0 Then
                'nothing to do here
            Else
                dgRows = New List(Of DataGridViewRow)

                ' The style is cloned from the status column so its other settings are kept, and
                ' only the colours differ on fixed rows.
                dgStyle = Me.colStatus.DefaultCellStyle.Clone
                dgStyle.BackColor = FIXED_COLOR
                dgStyle.SelectionBackColor = FIXED_COLOR

                For Each dbb As dbBox In dbBoxList
                    Try
                        'initialize strings for this row
                        MacAddr = ""
                        Name = ""
                        TypeDesc = ""

                        SecuredComm = False
                        AlwaysSecureComm = False

                        MacAddr = dbb.MacNum
                        DevType = dbb.DevType
                        Name = dbb.BoxName
                        PlatformTag = dbb.PlatformTag
                        SaveUseSecureComm = dbb.UseSecure
                        IPAddr = dbb.IPAddr
                        ' The sort key is built from the address as stored, before the address
                        ' shown may be blanked on the next lines.
                        SortSeq = DeviceSupport.BuildIPSeq(IPAddr)

                        If DeviceSupport.IsDefinedAddress(IPAddr) = False Then
                            IPAddr = ""
                        End If

                        ' A device with no name is shown under its MAC address.
                        If Len(Name) = 0 Then
                            Name = MacAddr
                        End If

                        If dbDevTypes IsNot Nothing AndAlso dbDevTypes.ContainsKey(DevType) Then
                            'translate text val from db
                            TypeDesc = dbDevTypes(DevType).Description

                            'add or remove the 'One-Way' text and translate text as needed
                            TypeDesc = DEVINFO.BuildDevTypeDesc(TypeDesc, DevType, dbb.OneWayFlag)
                        End If

                        'this flag identifies any device types that require secure comm
                        AlwaysSecureComm = DEVINFO(DevType).AlwaysSecureComm(PlatformTag)
                        ' A device type that requires secure comm is shown as secured even if its
                        ' stored flag is off.
                        If AlwaysSecureComm = True Then
                            SecuredComm = True
                        Else
                            SecuredComm = SaveUseSecureComm
                        End If

                        'create a new datagrid row and add cells
                        dgRow = New DataGridViewRow
                        ' CreateCells gives the row one cell per dg1 column, so the cells can be
                        ' addressed by column Index before the row is added.
                        dgRow.CreateCells([dg1])

                        'this is set to resize under normal conditions for efficiency,
                        'but this only works when all rows are a reasonable default size
                        'so we resize any rows that would keep this property from working correctly
                        If m_MinRowHeight > dgRow.MinimumHeight Then
                            dgRow.MinimumHeight = m_MinRowHeight
                        End If

                        dgRow.Cells(colSecure.Index).Value = SecuredComm
                        ' The Tag keeps the stored flag, and SaveData writes a row only when Value
                        ' differs from it. For example, a required-secure device stored as False
                        ' has Value True and Tag False, so saving writes True for it.
                        dgRow.Cells(colSecure.Index).Tag = SaveUseSecureComm
                        ' Rows of device types that require secure comm are read-only. The All,
                        ' None and global handlers all skip read-only rows.
                        dgRow.Cells(colSecure.Index).ReadOnly = AlwaysSecureComm

                        If AlwaysSecureComm = True Then
                            dgRow.Cells(colStatus.Index).Value = GetImageFromValue(IMAGE_LOCK)
                            dgRow.Cells(colStatus.Index).Tag = IMAGE_LOCK_FIXED
                            dgRow.Cells(colStatus.Index).Style = dgStyle
                        Else
                            ImgValue = GetImageValue(MainSecureComm, SecuredComm)
                            dgRow.Cells(colStatus.Index).Value = GetImageFromValue(ImgValue)
                            dgRow.Cells(colStatus.Index).Tag = ImgValue
                        End If

                        dgRow.Cells(colName.Index).Value = Name
                        dgRow.Cells(colMac.Index).Value = MacAddr
                        dgRow.Cells(colIP.Index).Value = IPAddr
                        dgRow.Cells(colIP.Index).Tag = SortSeq
                        dgRow.Cells(colType.Index).Value = TypeDesc

                        dgRows.Add(dgRow)

                    Catch ex As Exception
                        RetBool = False
                        Trace.WriteLine(ex.ToString)
                    End Try

                Next

                ' Rows are added in a single range call, which is much cheaper than adding them
                ' one at a time.
                If dgRows.Count > 0 Then
                    Dim dgArray() As DataGridViewRow = dgRows.ToArray

                    dg1.Rows.AddRange(dgArray)
                End If
            End If

            Return RetBool
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            dg1.Visible = True
            SetupButtons()
            m_IgnoreClicks = OldIgnoreFlag
        End Try
    End Function

    ''' <summary>
    ''' The device updates and the ask-reset run inside one transaction. Any failure rolls the
    ''' transaction back and returns False. On success the return value is the result of the commit.
    ''' </summary>
    Private Function SaveData() As Boolean
        Dim RetBool As Boolean
        Dim MacAddr As String
        Dim TestSecure As Boolean
        Dim OrigSecure As Boolean
        Dim MainSecured As Boolean
        Dim AutoSecured As Boolean
        Dim AskBefore As Boolean
        Dim SqlTran As String = ""

        Try
            RetBool = True

            Me.Cursor = Cursors.WaitCursor

            MainSecured = chkSecure.Checked
            AutoSecured = chkAutoSecure.Checked

            ' When auto-secure is off the ask checkbox is hidden, so ask is saved as True whatever
            ' the box shows.
            If AutoSecured = True Then
                AskBefore = chkAskToUnsecure.Checked
            Else
                AskBefore = True
            End If

            If dbAccess.Transaction_Begin(SqlTran) = False Then
                RetBool = False
            Else
                If RetBool = True AndAlso dg1.Rows.Count > 0 Then
                    For Each dgRow As DataGridViewRow In dg1.Rows
                        MacAddr = CStr(dgRow.Cells(colMac.Name).Value)
                        OrigSecure = CBool(dgRow.Cells(colSecure.Name).Tag)
                        TestSecure = CBool(dgRow.Cells(colSecure.Name).Value)

                        ' Only rows the user changed are written. The first failed write stops the
                        ' loop and fails the save.
                        If OrigSecure <> TestSecure AndAlso _
                         dbAccess.Boxes_SetUseSecure(MacAddr, TestSecure, False) = False Then
                            RetBool = False
                            Exit For
                        End If
                    Next
                End If

                ' If either the auto-secure or the ask setting changed from its loaded value,
                ' every asked-unsecure marker is cleared. For example, loaded auto True and ask
                ' True, saved auto False: this forces AskBefore True but AutoSecured differs, so
                ' the clear runs.
                If RetBool = True AndAlso ((AutoSecured <> m_CurrAutoState) Or (AskBefore <> m_CurrAskState)) AndAlso dbAccess.Boxes_ClearAllAskedUnsecure = False Then
                    RetBool = False
                End If

                If RetBool = True Then
                    ' Only the main secure setting's save result can fail the operation. The three
                    ' saves that follow ignore their results.
                    If modRegSettings.SaveBoolToReg(REG_KEY_SECURE_COMM, MainSecured) = False Then
                        RetBool = False
                    Else
                        Call modRegSettings.SaveBoolToReg(REG_KEY_AUTO_SECURE, AutoSecured)
                        Call modRegSettings.SaveBoolToReg(REG_KEY_ASK_TO_UNSECURE, AskBefore)
                        Call modRegSettings.SaveBoolToReg(REG_KEY_LEGACY_COMM, chkLegacyComm.Checked)

                        If MainSecured = False Then
                            'to try and kickstart the primary channel into eventually being used
                            Call modRegSettings.SaveBoolToReg(REG_KEY_RECOVERY_UNSECURE, True)
                        End If
                    End If
                End If

                If RetBool = True Then
                    'commit the transaction
                    RetBool = dbAccess.Transaction_Commit
                Else
                    'rollback the transaction
                    Call dbAccess.Transaction_Rollback()
                End If
            End If

            Return RetBool

        Catch ex As Exception
            RetBool = False
            Call dbAccess.Transaction_Rollback(SqlTran)
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Redraws one row from its checkbox value and the given global state, and stores the image
    ''' value in the Tag so status sorting stays correct. A Nothing row is ignored.
    ''' </summary>
    Private Sub SetRowImage(ByVal dgRow As DataGridViewRow, _
     ByVal MainState As Boolean)
        Try
            If dgRow Is Nothing = False Then
                Dim ItemState As Boolean = CBool(dgRow.Cells(colSecure.Name).Value)
                Dim ImgVal As Integer = GetImageValue(MainState, ItemState)

                dgRow.Cells(colStatus.Name).Value = GetImageFromValue(ImgVal)
                dgRow.Cells(colStatus.Name).Tag = ImgVal
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Called from LoadDevices' Finally block, so All and None are disabled whenever the grid ends
    ''' up empty, including after a failed load.
    ''' </summary>
    Private Sub SetupButtons()
        Try
            If dg1.Rows.Count = 0 Then
                cmdAll.Enabled = False
                cmdNone.Enabled = False
            Else
                cmdAll.Enabled = True
                cmdNone.Enabled = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Centers the two header cells and sets minimum widths of 60 scaled by m_Scaler's current
    ''' factor.
    ''' </summary>
    Private Function SetupDeviceList() As Boolean
        Try
            Dim RetBool As Boolean = True
            Dim dgStyle As DataGridViewCellStyle = New DataGridViewCellStyle

            dgStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            colSecure.HeaderCell.Style = dgStyle
            colStatus.HeaderCell.Style = dgStyle

            colSecure.MinimumWidth = m_Scaler.ScaleWidthByCurrent(60)
            colStatus.MinimumWidth = m_Scaler.ScaleWidthByCurrent(60)

            Return RetBool
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The clear button and the ask checkbox matter only while auto-secure is on, so they are shown
    ''' only then.
    ''' </summary>
    Private Sub SetupForAutoSecure()
        Try
            cmdClear.Visible = chkAutoSecure.Checked
            chkAskToUnsecure.Visible = chkAutoSecure.Checked
            chkAskToUnsecure.Checked = True 'always set this back to checked whenever switching states
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
