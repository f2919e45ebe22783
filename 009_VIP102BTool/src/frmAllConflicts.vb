' Shows the categories of database conflicts handed in by the caller, and opens a modal dialog for
' whichever category the user picks so those conflicts can be resolved. Each list entry is a
' clsItemForList whose ItemVal holds the ConflictTypes value, and BuildList is the only place that
' fills the list. After a dialog reports a change, the database is rescanned, the list is rebuilt
' from the fresh results, and the main form is told whether any conflicts remain. The caller must
' set Conflicts and AllowScanCheckBox before the form loads, because Load reads both. Closing the
' form always refreshes the main display, and stores the scan checkbox in the registry only if the
' user changed it.
Option Explicit On
Option Strict On
Option Infer Off
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataItems
Friend Class frmAllConflicts
    'Purpose : Display the specific types of database conflicts detected by the last scan.
    '          If the user selects a specific type of conflict, call the appropriate method
    '          to display a form to resolve those conflicts.

#Region "Private variables"
    ''' <summary>
    ''' Registry value read when the form loads; on close it is compared with the checkbox so the
    ''' registry is written only when the user actually changed the setting.
    ''' </summary>
    Private m_OrigScanValue As Boolean
#End Region

#Region "Public propeties"
    'Purpose : Set to true if the class that calls this form will be responsible for setting the
    '          class level ScanConflicts variable based on this checkbox.
    Public Property AllowScanCheckBox As Boolean = False

    'Purpose : If the calling class passes in a specific list of conflicts to display, they
    '          will be set into this variable.
    Public Property Conflicts As List(Of ConflictTypes) = Nothing
#End Region

#Region "Form events"
    ''' <summary>
    ''' SetupScanCheckBox runs before BuildList, and both depend on properties the caller set before
    ''' showing the form; if Conflicts is Nothing the list stays empty and SetFormState shows the
    ''' no-conflicts message.
    ''' </summary>
    Private Sub frmAllConflictsLoad(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        'Purpose : Initialize the form

        Try
            '===== Set the form icon
            Me.Icon = My.Resources.Resources.BoxGray

            '===== Set checkbox state
            SetupScanCheckBox()

            '===== Add the conflict details
            BuildList(Conflicts)
        Catch ex As Exception
            ' Exceptions are only traced, so a failure here still shows the form, possibly without
            ' its list or checkbox set up.
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Runs however the form is closed, including through cmdClose, so the main display is
    ''' refreshed on every close whether or not anything was fixed.
    ''' </summary>
    Private Sub frmAllConflicts_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        'Purpose : Handle any cleanup as needed due to the form being closed

        Try
            '===== Rescan the database
            frmMaine.DefInstance.RefreshDisplay(False, False, False, True)

            ' When the checkbox was hidden its value is ignored here; if RefreshDisplay throws,
            ' this save is skipped because both share one Try block.
            If AllowScanCheckBox Then
                '===== Check for a change in the checkbox value
                Dim NewScan As Boolean = chkScanConflicts.Checked
                ' For example, a stored True that the user unchecks gives False, which differs, so
                ' it is saved; checking and unchecking again leaves it equal and nothing is
                ' written.
                If NewScan <> m_OrigScanValue Then
                    SaveBoolToReg(REG_KEY_SCAN_CONFLICTS, NewScan)
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub cmdClose_Click(sender As System.Object, e As System.EventArgs) Handles cmdClose.Click
        'Purpose : Close the form

        Try
            ' Close raises FormClosed, so the refresh and the registry save happen in that handler
            ' rather than here.
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Reads the selected conflict type, opens the matching modal dialog, and records in HadChange
    ''' whether a rescan is needed; only then is the list rebuilt from a fresh database check.
    ''' </summary>
    Private Sub cmdView_Click(sender As System.Object, e As System.EventArgs) Handles cmdView.Click
        'Purpose : Handle any edit requests

        Dim HadChange As Boolean = False
        Dim Idx As Integer
        Dim NewList As List(Of ConflictTypes) = Nothing
        Dim SelectedConflict As ConflictTypes
        Dim FoundIPErrors As Boolean

        Try
            ' The Finally block restores the default cursor even if a dialog or database call
            ' throws.
            Me.Cursor = Cursors.WaitCursor

            '===== Set List of Invalid Codes list object to Nothing so all codes will be checked on node's CheckSelf method
            Dim ConflictItem As List(Of dbCodeItem) = Nothing
            ' These lists start as Nothing, are passed to the dbAccess lookup for their case, and
            ' are then handed to the dialog as they stand.
            Dim IPConflicts As List(Of dbIPItem) = Nothing
            Dim SIPConflicts As List(Of dbSIPAddress) = Nothing
            ' Holds the Boolean returned by the dbAccess lookups; where it is used, False is
            ' passed to the dialog as HadDetectError so the dialog knows detection did not
            ' succeed.
            Dim DoScan As Boolean

            If lb1.Items.Count > 0 Then
                Idx = lb1.SelectedIndex
                ' SelectedIndex is -1 when nothing is selected, in which case nothing is opened.
                If Idx >= 0 Then
                    '===== Get the conflict/error to fix
                    SelectedConflict = CType(DirectCast(lb1.Items(Idx), clsItemForList).ItemVal, ConflictTypes)
                    Select Case SelectedConflict
                        Case ConflictTypes.ConflictStatic
                            '===== Create new Static/CID/Group conflict object
                            Dim frmNew As New frmStaticCache()
                            frmNew.ShowDialog()
                            frmNew.Dispose()
                            frmNew = Nothing
                            ' These dialogs report no change flag, so a change is always assumed
                            ' and the list is always rescanned after they close.
                            HadChange = True


                        Case ConflictTypes.ConflictGroup
                            '===== Create new conflict object
                            Dim frmNew As New frmGroupCache()
                            frmNew.ShowDialog()
                            frmNew.Dispose()
                            frmNew = Nothing
                            HadChange = True

                        Case ConflictTypes.ConflictCID
                            '===== Create new Static/CID/Group conflict object
                            Dim frmNew As New frmCIDRinging()
                            frmNew.ShowDialog()
                            frmNew.Dispose()
                            frmNew = Nothing
                            HadChange = True

                        Case ConflictTypes.ConflictCodeTrans
                            Dim frmNew As New frmCodeTranslation()
                            frmNew.ShowDialog()
                            frmNew.Dispose()
                            frmNew = Nothing
                            HadChange = True

                        Case ConflictTypes.ConflictNetwork
                            Dim frmNew As New frmNetworkGlobal()
                            frmNew.ShowDialog()
                            frmNew.Dispose()
                            frmNew = Nothing
                            HadChange = True

                        Case ConflictTypes.ConflictDialCode
                            DoScan = dbAccess.DialCodes_GetAllConflicts(ConflictItem)
                            Dim frmNew As New frmCodeErrors() With {.ErrorType = frmCodeErrors.CodeErrorTypes.AllConflicts,
                                                                    .InvalidCodes = ConflictItem,
                                                                    .HadDetectError = (DoScan = False)}
                            frmNew.ShowDialog()
                            ' AnyCleared is read before Dispose so the value comes from the form
                            ' while it is still live.
                            HadChange = frmNew.AnyCleared
                            frmNew.Dispose()
                            frmNew = Nothing

                        Case ConflictTypes.ConflictCodeLength
                            DoScan = dbAccess.DialCodes_CheckLengths(CURRENT_CODE_LENGTH, ConflictItem)
                            Dim frmNew As New frmCodeErrors() With {.ErrorType = frmCodeErrors.CodeErrorTypes.CodeLengths,
                                                                    .InvalidCodes = ConflictItem,
                                                                    .HadDetectError = (DoScan = False)}
                            frmNew.ShowDialog()
                            HadChange = frmNew.AnyCleared
                            frmNew.Dispose()
                            frmNew = Nothing

                        Case ConflictTypes.ConflictIPAddr
                            DoScan = dbAccess.Boxes_GetAllIPConflicts(IPConflicts)
                            ' This case never sets HadChange, so the list is not rebuilt after
                            ' this dialog closes, and DoScan is not passed on.
                            Dim frmNew As New frmIPConflicts() With {.ShowIPError = False, .IPConflicts = IPConflicts}
                            frmNew.ShowDialog()
                            frmNew.Dispose()
                            frmNew = Nothing

                        Case ConflictTypes.ConflictControlGroup
                            Dim frmNew As New frmControlGroups()
                            frmNew.ShowDialog()
                            frmNew.Dispose()
                            frmNew = Nothing
                            HadChange = True

                        Case ConflictTypes.ConflictVolumeOffsets
                            Dim frmNew As New frmVolumeOffsets()
                            frmNew.ShowDialog()
                            frmNew.Dispose()
                            frmNew = Nothing
                            HadChange = True

                        Case ConflictTypes.ConflictSIPAddress
                            DoScan = dbAccess.SIPAddress_GetAllConflicts(SIPConflicts)
                            Dim frmNew As New frmSIPConflicts() With {.HadDetectError = (DoScan = False),
                                                                      .ConfType = frmSIPConflicts.ConfTypes.AllConflicts,
                                                                      .ConflictItems = SIPConflicts}
                            frmNew.ShowDialog()
                            HadChange = frmNew.AnyCleared
                            frmNew.Dispose()
                            frmNew = Nothing

                        Case ConflictTypes.ConflictScope
                            Dim frmNew As New frmScope()
                            frmNew.ShowDialog()
                            frmNew.Dispose()
                            frmNew = Nothing
                            HadChange = True

                        Case ConflictTypes.ConflictStrobeSync
                            Dim frmNew As New frmStrobeMaster() With {.SourceMac = ""}
                            frmNew.ShowDialog()
                            ' Unlike most cases, this one rescans only when the dialog reports
                            ' that changes were made.
                            HadChange = frmNew.ChangesMade
                            frmNew.Dispose()
                            frmNew = Nothing

                        Case ConflictTypes.ConflictFlashGroups
                            Dim frmNew As New frmFlashGroups()
                            Dim Result As DialogResult

                            Result = frmNew.ShowDialog()
                            frmNew.Dispose()
                            frmNew = Nothing
                            ' Only an OK result counts as a change; cancelling leaves the list as
                            ' it was.
                            If Result = System.Windows.Forms.DialogResult.OK Then
                                HadChange = True
                            End If

                        Case ConflictTypes.ConflictFeatureDefs
                            Dim frmNew As New frmFeatureDefs() With {.MacNum = String.Empty}
                            frmNew.ShowDialog()
                            frmNew.Dispose()
                            frmNew = Nothing
                            ' A rescan follows only when the stored feature-conflicts setting
                            ' reads False after the dialog closes, not whenever the dialog changed
                            ' something.
                            Dim TempBool As Boolean = GetBoolFromReg(REG_KEY_FEATURE_CONFLICTS, REG_DEF_FEATURE_CONFLICTS)
                            If TempBool = False Then
                                HadChange = True
                            End If

                        Case ConflictTypes.ConflictEncryptComms
                            Dim frmNew As New frmEncryptComms
                            frmNew.ShowDialog()
                            HadChange = frmNew.AnyChanged
                            frmNew.Dispose()
                            frmNew = Nothing

                    End Select

                    If HadChange Then
                        '===== Rescan the database to see if the changes fixed all the errors of this specific type
                        Me.Cursor = Cursors.WaitCursor
                        ' The same stored feature setting is passed to the full conflict check so
                        ' the rebuilt list reflects its current value.
                        Dim LookForFeatures As Boolean = GetBoolFromReg(REG_KEY_FEATURE_CONFLICTS, REG_DEF_FEATURE_CONFLICTS)
                        dbAccess.Devices_GetAllConflicts(CURRENT_CODE_LENGTH, False, LookForFeatures, NewList)

                        '===== Rebuild this list
                        BuildList(NewList)

                        '===== Tell the main form the status of conflicts present in the database
                        If (NewList IsNot Nothing AndAlso NewList.Count > 0) Then FoundIPErrors = True
                        frmMaine.DefInstance.SetConflictsExist(FoundIPErrors)
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Reuses the View handler, so a double click with no selection does nothing.
    ''' </summary>
    Private Sub lb1_DoubleClick(sender As Object, e As System.EventArgs) Handles lb1.DoubleClick
        'Purpose : Handle any edit requests

        Try
            ' Passing lb1 as the sender has no effect, since cmdView_Click never reads its
            ' arguments.
            cmdView_Click(lb1, New System.EventArgs())
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
#End Region

#Region "Form setup"
    ''' <summary>
    ''' Returns False if any type has no description (that entry is left out) or if an exception
    ''' occurs; SetFormState runs in Finally so the button and message always match whatever ended
    ''' up in the list.
    ''' </summary>
    Private Function BuildList(Items As List(Of ConflictTypes)) As Boolean

        Dim AllGood As Boolean
        Dim NewIdx As Integer
        Dim OldSelectedID As ConflictTypes
        Dim LBIdx As Integer

        Try
            AllGood = True

            '===== Store the id of the item currently selected so we can try to reselect it
            If lb1.SelectedItem Is Nothing Then
                ' With no current selection, the enum value 0 is used as the type to look for when
                ' rebuilding.
                OldSelectedID = CType(0, ConflictTypes)
            Else
                OldSelectedID = CType(DirectCast(lb1.SelectedItem, clsItemForList).ItemVal, ConflictTypes)
            End If

            '===== Clear the list
            lb1.Items.Clear()

            '===== Add the items from the list
            If Items IsNot Nothing AndAlso Items.Count > 0 Then
                For Each Conf As ConflictTypes In Items
                    Dim TempTxt As String = GetConflictTypeDesc(Conf)
                    ' An empty description means the type is not one GetConflictTypeDesc knows, so
                    ' it is skipped rather than shown as a blank line.
                    If TempTxt.Length = 0 Then
                        AllGood = False
                    Else
                        ' Add returns the new item's index, which is remembered when it matches
                        ' the previous selection so that item can be reselected.
                        NewIdx = lb1.Items.Add(New clsItemForList(CInt(Conf), TempTxt))
                        If Conf = OldSelectedID Then LBIdx = NewIdx
                    End If
                Next
            End If

            '===== Set the selected item, if any
            If lb1.Items.Count > 0 AndAlso LBIdx >= 0 Then lb1.SelectedIndex = LBIdx

            Return AllGood

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            SetFormState()
        End Try

    End Function

    ''' <summary>
    ''' Maps each known conflict type to its display text; any value not listed falls through and
    ''' returns an empty string, which BuildList treats as unknown.
    ''' </summary>
    Private Function GetConflictTypeDesc(TypeID As ConflictTypes) As String

        Dim TypeDesc As String = ""

        Try
            Select Case TypeID
                Case ConflictTypes.ConflictStatic
                    TypeDesc = "Phone Book Data"

                Case ConflictTypes.ConflictGroup
                    TypeDesc = "Audio Groups Data"

                Case ConflictTypes.ConflictCID
                    TypeDesc = "CID Ringing Data"

                Case ConflictTypes.ConflictCodeTrans
                    TypeDesc = "Code Translation Data"

                Case ConflictTypes.ConflictNetwork
                    TypeDesc = "System Network Settings"

                Case ConflictTypes.ConflictDialCode
                    TypeDesc = "Dial Code Conflicts"

                Case ConflictTypes.ConflictCodeLength
                    TypeDesc = "Dial Code Lengths"

                Case ConflictTypes.ConflictIPAddr
                    TypeDesc = "IP Address Conflicts"

                Case ConflictTypes.ConflictControlGroup
                    TypeDesc = "Control Groups Data"

                Case ConflictTypes.ConflictVolumeOffsets
                    TypeDesc = "Volume Offsets"

                Case ConflictTypes.ConflictSIPAddress
                    TypeDesc = "SIP Address Conflicts"

                Case ConflictTypes.ConflictScope
                    TypeDesc = "Global Scope Definitions"

                Case ConflictTypes.ConflictStrobeSync
                    TypeDesc = "Strobe Sync Master"

                Case ConflictTypes.ConflictFlashGroups
                    TypeDesc = "Flasher Groups"

                Case ConflictTypes.ConflictFeatureDefs
                    TypeDesc = "Unrecognized Features"

                Case ConflictTypes.ConflictEncryptComms
                    TypeDesc = "VoIP Encryption Settings"

            End Select

            '===== Return the error description
            Return TypeDesc

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Driven only by the item count: an empty list disables View and shows the no-conflicts
    ''' message in GOOD_COLOR; otherwise View is enabled and the message uses FAIL_COLOR.
    ''' </summary>
    Private Sub SetFormState()
        'Purpose : Set all fields to appropriate state

        Try
            '===== Enable or disable the main controls
            If lb1.Items.Count = 0 Then
                cmdView.Enabled = False
                lblMsg.ForeColor = GOOD_COLOR
                lblMsg.Text = "No conflicts have been detected at this time."
            Else
                cmdView.Enabled = True
                lblMsg.ForeColor = FAIL_COLOR
                lblMsg.Text = "The following types of conflicts or data errors were detected:"
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' The checkbox is loaded from the registry even when it will be hidden, so m_OrigScanValue is
    ''' always set before FormClosed compares against it.
    ''' </summary>
    Private Sub SetupScanCheckBox()
        'Purpose : Initialize the checkbox state
        Try
            '===== Set the state
            m_OrigScanValue = GetBoolFromReg(REG_KEY_SCAN_CONFLICTS, REG_DEF_SCAN_CONFLICTS)
            chkScanConflicts.Checked = m_OrigScanValue

            '===== Set the visible status
            If AllowScanCheckBox Then
                chkScanConflicts.Visible = True
            Else
                chkScanConflicts.Visible = False
                ' With the checkbox hidden, the button panel is centred using integer division: a
                ' form width of 400 and a panel width of 200 gives Left = 100.
                PanelButtons.Left = (Me.Width - PanelButtons.Width) \ 2
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub
#End Region

End Class
