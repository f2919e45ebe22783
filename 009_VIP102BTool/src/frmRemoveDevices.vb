' A dialog lists every scanned device (box) from the database in a checkable list and removes the
' checked ones from the scan results, optionally adding them to an ignore list as well.
' LoadDevices fills the list once when the form loads, and SetButtonStates enables the buttons
' only while rows remain. Both remove buttons call RemoveDevices, which runs one transaction per
' device inside a multi-box transaction and drops only committed rows from the list afterwards.
' When anything was removed, the main form is refreshed and CleanWhenNoWorking may purge the box
' table; the dialog closes itself once its list is empty.
Option Strict On
Option Explicit On
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo.DeviceInfo
Imports VoipDeviceInfo.DeviceSupport

Friend Class frmRemoveDevices
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created in the Load handler and then used by every column-header click, so it must exist
    ''' before any sorting is requested.
    ''' </summary>
    Private ListSorter As clsListViewSorter

    ''' <summary>
    ''' The base call resizes the controls, and GuiScaler then applies the same factor to lv1's
    ''' column widths so the columns keep their proportions after scaling.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try

            MyBase.ScaleControl(factor, specified)
            GuiScaler.ScaleListViewColumns(lv1, factor)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The sorter is created before the list is filled; LoadDevices also sets the button states and
    ''' decides whether the sample button is visible.
    ''' </summary>
    Private Sub frmRemoveDevices_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Me.Icon = My.Resources.BoxGray
            ListSorter = New clsListViewSorter
            LoadDevices()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click
        Try

            For Each item As ListViewItem In lv1.Items
                item.Checked = True
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike cmdAll, this also unchecks every non-sample row, so only the sample devices end up
    ''' checked. LoadDevices shows this button only when at least one sample device was listed.
    ''' </summary>
    Private Sub cmdAllSample_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAllSample.Click
        Try
            Dim VoipMac As String

            'Set the checked status for all sample devices to 'True'.

            For Each lvi As ListViewItem In lv1.Items
                VoipMac = lvi.SubItems(chMac.Index).Text
                lvi.Checked = IsSampleDevice(VoipMac)
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click
        Try
            For Each item As ListViewItem In lv1.Items
                item.Checked = False
            Next

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Needs at least one checked row and a Yes confirmation before it calls RemoveDevices without
    ''' ignoring. OK and AnyRemoved are separate, so a partial failure can still refresh the display
    ''' for the rows that were removed and then show the warning.
    ''' </summary>
    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        Dim AnyRemoved As Boolean
        Dim OK As Boolean

        Try

            If lv1.CheckedItems.Count = 0 Then
                MsgBox("Please select the devices that you want to remove.", _
                       MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, _
                       "Devices Required")
            Else
                If MsgBox("Selected devices will be removed from the current scan results.  Do you want to continue?", _
                       MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, _
                       "Remove Devices") = MsgBoxResult.Yes Then

                    Me.Cursor = Cursors.WaitCursor

                    ' Example: three devices are checked and the second one fails. The first and
                    ' third are committed and dropped from lv1, so AnyRemoved is True, OK is
                    ' False, and both the refresh and the error message happen.
                    OK = RemoveDevices(False, AnyRemoved)

                    If AnyRemoved Then
                        '*** Do NOT preserve device list selections.
                        frmMaine.DefInstance.RefreshDisplay(True, True, True, True)
                        CleanWhenNoWorking()
                    End If

                    Me.Cursor = Cursors.Default

                    If Not OK Then
                        MsgBox("All selected devices could not be removed at this time.", _
                              MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, _
                              "Data Error")
                    End If

                    ' RemoveDevices has already taken the committed rows out of lv1, so an empty
                    ' list means no devices remain to act on.
                    If lv1.Items.Count = 0 Then
                        Me.Close()
                    End If

                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same flow as cmdRemove_Click but passes True, so non-sample devices are also
    ''' written to the ignore list. Sample devices are deleted outright in both cases and never go
    ''' on the ignore list.
    ''' </summary>
    Private Sub cmdRemoveIgnore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveIgnore.Click
        Dim AnyRemoved As Boolean
        Dim OK As Boolean

        Try

            If lv1.CheckedItems.Count = 0 Then
                MsgBox("Please select the devices that you want to remove and ignore.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Devices Required")
            Else
                If MsgBox("Selected devices will be removed from the current scan results and ignored during future scans." & vbNewLine & vbNewLine & _
                    "Note:  To re-detect an ignored device, delete it from the 'Ignore List' located under the 'Device' menu." & vbNewLine & vbNewLine & _
                    "Do you want to continue?", MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, "Remove and Ignore Devices") = MsgBoxResult.Yes Then

                    Me.Cursor = Cursors.WaitCursor

                    OK = RemoveDevices(True, AnyRemoved)

                    If AnyRemoved Then
                        '*** Do NOT preserve device list selections.
                        frmMaine.DefInstance.RefreshDisplay(True, True, True, True)
                        CleanWhenNoWorking()
                    End If

                    Me.Cursor = Cursors.Default

                    If Not OK Then
                        MsgBox("All selected devices could not be removed and ignored at this time.", _
                              MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, _
                              "Data Error")
                    End If

                    If lv1.Items.Count = 0 Then
                        Me.Close()
                    End If

                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' For the address column the sorter is given two extra arguments and can use the sub-item
    ''' Tags, which LoadDevices filled with the BuildIPSeq value. Every other column uses the
    ''' sorter's default call.
    ''' </summary>
    Private Sub lv1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lv1.ColumnClick
        Try

            If e.Column = chAddr.Index Then

                'To sort this column, numbers are converted to a dotted-modulus sequence.
                ListSorter.SortOnColumnClick(lv1, e.Column, False, True)

            Else
                ListSorter.SortOnColumnClick(lv1, e.Column)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Purges only when the database reports zero working boxes and the main form's hardware tree
    ''' has no nodes. Any failure is traced and otherwise ignored, so the caller's removal result
    ''' does not change.
    ''' </summary>
    Private Sub CleanWhenNoWorking()
        Dim Trans As String = ""

        Try

            '*** Purge the 'Box' table if it has been fully emptied and an Access transaction is available.

            If dbAccess.Boxes_GetNumWorking() = 0 AndAlso _
                        frmMaine.DefInstance.treeHW.GetNodeCount(True) = 0 Then
                Try
                    If dbAccess.Transaction_Begin(Trans) Then
                        dbAccess.Boxes_DeleteAll(False)
                    End If

                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                Finally
                    ' The commit is attempted here even when Transaction_Begin returned False or
                    ' the delete threw, using whatever Trans holds at that point.
                    dbAccess.Transaction_Commit(Trans)
                End Try

                ' Unlike the full refresh in the remove handlers, this one passes False for the
                ' first two flags.
                frmMaine.DefInstance.RefreshDisplay(False, False, True, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when Boxes_GetAll succeeds, even with zero boxes, and False on a failed query
    ''' or an exception. The Finally block always ends the update, recomputes the button states and
    ''' sets the sample button's visibility, including after an error.
    ''' </summary>
    Private Function LoadDevices() As Boolean
        Dim OK As Boolean
        Dim DataOK As Boolean
        Dim Count, CountDevices As Integer
        Dim VoipMac As String
        Dim IpAddr As String
        Dim IpSeq As String
        Dim BoxName As String
        Dim DevType As Integer
        Dim DevDesc As String
        Dim ShowDevice As Boolean
        Dim SampleBox As Boolean
        Dim NewItem As ListViewItem
        Dim DevTypes As Dictionary(Of Integer, dbDevType) = Nothing
        Dim Boxes As List(Of dbBox) = Nothing

        Try

            OK = False
            DataOK = False
            SampleBox = False

            Me.lv1.BeginUpdate()
            ' The sorter is removed before clearing and adding, so rows appear in the order the
            ' database returned them until a column is clicked.
            lv1.ListViewItemSorter = Nothing
            lv1.Items.Clear()

            If dbAccess.Boxes_GetAll(Boxes, New BoxConditions) Then

                If Boxes.Count > 0 Then

                    '*** Retrieve a dictionary of unit types and their descriptions.
                    dbAccess.DevTypes_GetAll(DevTypes)

                    '*** Load devices into the listview.

                    For Count = 0 To Boxes.Count - 1

                        ShowDevice = True

                        ' When PASS_TRACK.HideBadPasswd is set, devices in the bad-password scan
                        ' state are not listed, so this dialog cannot remove them.
                        If PASS_TRACK.HideBadPasswd AndAlso Boxes(Count).ScanState = VoipDeviceInfo.DeviceEnums.ScanStates.StateBadPasswd Then
                            ShowDevice = False
                        End If

                        If ShowDevice Then

                            '*** Retrieve a device.

                            DevDesc = ""
                            VoipMac = Boxes(Count).MacNum
                            DevType = Boxes(Count).DevType


                            '*** Establish the device description.

                            If Not DevTypes Is Nothing Then
                                ' If the type is unknown, or DevTypes is still Nothing because its
                                ' result is not checked, the description stays empty.
                                If DevTypes.ContainsKey(DevType) Then
                                    DevDesc = DevTypes.Item(DevType).Description
                                    DevDesc = DEVINFO.BuildDevTypeDesc(DevDesc, DevType, Boxes(Count).OneWayFlag)
                                End If
                            End If

                            '*** Establish the device label; use the MAC if a unique box name is not available.

                            BoxName = Boxes(Count).BoxName
                            If Len(BoxName) = 0 Then BoxName = VoipMac

                            '*** Retrieve various strings that may be used by this form.

                            IpAddr = Boxes(Count).IPAddr
                            ' The sort key is built from the raw address before an undefined
                            ' address is blanked, so every row gets a Tag value.
                            IpSeq = VoipDeviceInfo.DeviceSupport.BuildIPSeq(IpAddr)

                            If Not VoipDeviceInfo.DeviceSupport.IsDefinedAddress(IpAddr) Then
                                'No address defined.
                                IpAddr = ""
                            End If

                            '*** Load various strings that may be used by this form.

                            NewItem = New ListViewItem(BoxName)
                            ' The item key is the MAC. The sub-items are added in the order name,
                            ' MAC, address, type, and the chName, chMac, chAddr and chType indexes
                            ' used elsewhere must match that order; the Tag on the next lines
                            ' depends on the address sub-item already existing.
                            NewItem.Name = VoipMac
                            NewItem.SubItems.Add(VoipMac)
                            NewItem.SubItems.Add(IpAddr)
                            NewItem.SubItems(chAddr.Index).Tag = IpSeq
                            NewItem.SubItems.Add(DevDesc)
                            lv1.Items.Add(NewItem)

                            If IsSampleDevice(VoipMac) Then
                                SampleBox = True
                            End If

                        End If
                    Next
                End If

                DataOK = True
            End If

            ' In WinForms a width of -2 sizes the column to fit its header, and the last column
            ' fills the remaining width.
            lv1.Columns(chType.Index).Width = -2

            OK = DataOK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            OK = False
        Finally
            lv1.EndUpdate()
            SetButtonStates()
            cmdAllSample.Visible = SampleBox
        End Try

        Return OK

    End Function

    ''' <summary>
    ''' Returns True only if the multi-box transaction starts, every checked device commits and the
    ''' multi-box end succeeds. AnyRemoved becomes True only when that end succeeds and at least one
    ''' device committed. BadTrans actually means 'still good': it starts True for each device, and
    ''' each failing step sets it False so the later steps are skipped.
    ''' </summary>
    Private Function RemoveDevices(AlsoIgnore As Boolean, ByRef AnyRemoved As Boolean) As Boolean
        Dim OK As Boolean
        Dim NormalBox As Boolean
        Dim DataError As Boolean
        Dim SampleBox As Boolean
        Dim BadTrans As Boolean
        Dim SecurityChanged As Boolean
        Dim SaveCleanup As DataCleanupFlags
        Dim VoipMac As String
        Dim BoxName As String
        Dim lvi As ListViewItem
        Dim Trans As String = ""
        Dim IgnoreInfo As dbIgnoreList = Nothing
        Dim ItemsToRemove As New List(Of ListViewItem)

        Try

            DataError = False
            AnyRemoved = False
            SecurityChanged = False

            Dim Cleanup As New DataCleanupFlags

            '*** Start a multiple-box transaction.

            Dim TransReady As Boolean = dbAccess.Transaction_MultiBegin()

            If Not TransReady Then
                DataError = True
                Exit Try
            End If

            Try

                '*** Clean up each box that is checked.

                For Each lvi In lv1.Items

                    If lvi.Checked Then

                        Try

                            Trans = ""
                            BadTrans = True
                            NormalBox = False
                            SampleBox = False
                            ' The cleanup flags are worked on in a copy. A device that rolls back
                            ' leaves Cleanup untouched, and only a committed device copies its
                            ' flags back.
                            SaveCleanup = Cleanup.Clone

                            VoipMac = lvi.SubItems(chMac.Index).Text
                            BoxName = lvi.SubItems(chName.Index).Text
                            SampleBox = VoipDeviceInfo.DeviceInfo.IsSampleDevice(VoipMac)

                            ' When Begin fails there is nothing to roll back; the Finally block
                            ' below still records the failure in DataError.
                            If Not dbAccess.Transaction_Begin(Trans) Then
                                BadTrans = False
                            Else

                                ' Non-sample devices are only marked as ignored in the box table.
                                ' The sample branch below deletes the box and its global data
                                ' instead.
                                If BadTrans AndAlso Not SampleBox Then

                                    '*** Set an ignored device so that it will be excluded from the next scan.
                                    If Not dbAccess.Boxes_SetIgnored(VoipMac) Then
                                        BadTrans = False
                                    End If

                                End If

                                If BadTrans AndAlso SampleBox Then

                                    '*** Delete a sample device entirely.
                                    If BadTrans AndAlso Not dbAccess.Boxes_Delete(VoipMac) Then
                                        BadTrans = False
                                    End If

                                    If BadTrans AndAlso Not dbAccess.Devices_RemoveDataGlobal(VoipMac, SaveCleanup) Then
                                        BadTrans = False
                                    End If

                                End If

                                ' One IgnoreInfo object is reused for every device, and its MAC
                                ' and name are overwritten before each add or edit.
                                If AlsoIgnore AndAlso BadTrans AndAlso Not SampleBox Then
                                    If IgnoreInfo Is Nothing Then IgnoreInfo = New dbIgnoreList
                                    IgnoreInfo.MacNum = VoipMac
                                    IgnoreInfo.BoxName = BoxName
                                    If Not dbAccess.IgnoreList_AddEdit(IgnoreInfo) Then
                                        BadTrans = False
                                    End If
                                End If

                                ' Any failed step rolls back every change made for this device, so
                                ' a device is either fully handled or left as it was.
                                If Not BadTrans Then
                                    dbAccess.Transaction_Rollback()
                                Else

                                    '*** End a transaction for a single removed device.
                                    If Not dbAccess.Transaction_Commit() Then
                                        BadTrans = False
                                    Else
                                        Trans = ""
                                        ' Rows are collected here and removed after the loop,
                                        ' because removing items from lv1.Items while For Each is
                                        ' walking them would break the enumeration.
                                        ItemsToRemove.Add(lvi)
                                        Cleanup = SaveCleanup.Clone
                                        ' SecurityChanged carries over from device to device, so
                                        ' Security_Synchronize runs once after the loop rather
                                        ' than once per device.
                                        If Cleanup.SecurityChanged Then SecurityChanged = True
                                    End If

                                End If

                            End If

                        Catch ex As Exception
                            BadTrans = False
                            dbAccess.Transaction_Rollback(Trans)
                            Trace.WriteLine(ex.ToString)
                        Finally
                            If Not BadTrans Then
                                DataError = True
                            End If
                        End Try

                    End If

                Next lvi

                '*** Mark all global passwords as changed.

                If SecurityChanged Then
                    dbAccess.Security_Synchronize("", True)
                End If

            Catch ex As Exception
                DataError = True
                Trace.WriteLine(ex.ToString)
            Finally

                '*** End the multiple-box transaction.

                If Not dbAccess.Transaction_MultiEnd() Then
                    DataError = True
                ElseIf ItemsToRemove.Count > 0 Then
                    AnyRemoved = True
                    Try
                        lv1.BeginUpdate()
                        For Each lvi In ItemsToRemove
                            lvi.Remove()
                        Next

                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString)
                    Finally
                        lv1.EndUpdate()
                        SetButtonStates()
                    End Try
                End If

            End Try

            OK = Not DataError


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            OK = False
        End Try
        Return OK
    End Function

    ''' <summary>
    ''' Enable or disable buttons on the form.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetButtonStates()
        Dim FoundDevices As Boolean

        Try

            FoundDevices = lv1.Items.Count > 0
            cmdAll.Enabled = FoundDevices
            cmdNone.Enabled = FoundDevices
            cmdRemove.Enabled = FoundDevices
            cmdRemoveIgnore.Enabled = FoundDevices

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
