' Manages the phone book in a Windows form: dial codes, each mapped to an IP address, a channel
' and a device type. Load fills the device-type and channel combos and reads box names. LoadData
' then fills lvCodes. Selecting one code copies its values into the edit fields. When the database
' returns other entries for that code, they appear in lvConflicts and the form grows to show them.
' Add, update, delete and rebuild each run inside a dbAccess transaction and change the list only
' after a commit succeeds. m_MainNeedsRefresh records whether the main form must be refreshed on
' close, and IgnoreClicks suppresses selection handling while the list is rebuilt or sorted.
Option Strict On
Option Explicit On

Imports Nortavio.Common
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Friend Class frmStaticCache
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Column indexes shared by lvCodes and lvConflicts. AddListItem and AddConflictListItem add
	''' subitems in exactly this order, so changing a constant without reordering those Add calls
	''' puts values under the wrong header. DevValCol holds the numeric device type, which the
	''' selection handlers parse back with Val.
	''' </summary>
	Private Const CodeCol As Integer = 0
	Private Const IPCol As Integer = 1
	Private Const ChannelCol As Integer = 2
	Private Const DevDescCol As Integer = 3
	Private Const DevValCol As Integer = 4

	''' <summary>
	''' Form heights for the two layouts, measured once in Load from the designer size.
	''' ConflictsHeight is the full size with the conflict list; NormalHeight is that size minus the
	''' conflict label, the list and their spacing.
	''' </summary>
	Private NormalHeight As Integer
	Private ConflictsHeight As Integer

	''' <summary>
	''' Starts True so that selection events raised while InitializeComponent builds the controls
	''' are ignored; the constructor clears it. LoadData and the column-click handler set it
	''' temporarily and then restore it.
	''' </summary>
	Private IgnoreClicks As Boolean = True

	''' <summary>
	''' Each list has its own sorter so that each keeps its own sort column and order; sorting one
	''' list leaves the other's order untouched.
	''' </summary>
	Private CodeSorter As clsListViewSorter
	Private ConfSorter As clsListViewSorter

	''' <summary>
	''' Set whenever a committed change may alter what the main form shows; read only in the Closing
	''' handler, which refreshes the main form once instead of after every edit.
	''' </summary>
	Private m_MainNeedsRefresh As Boolean

	''' <summary>
	''' Box names keyed by MAC string, filled during Load and read only by AddConflictListItem; if
	''' it stays Nothing that method falls back to showing the MAC itself.
	''' </summary>
	Private m_BoxNames As Dictionary(Of String, String)

	Public Sub New()
		MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

		' From here on lvCodes_SelectedIndexChanged reacts to selection changes.
		IgnoreClicks = False
	End Sub

	''' <summary>
	''' Runs when the form is scaled for DPI or font. The base call scales the controls, and the
	''' ListView column widths are then scaled separately with the same factor so the headers keep
	''' their proportions.
	''' </summary>
	Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
		Try
			MyBase.ScaleControl(factor, specified)

			GuiScaler.ScaleListViewColumns(Me.lvCodes, factor)
			GuiScaler.ScaleListViewColumns(Me.lvConflicts, factor)

		Catch ex As System.Exception
			System.Diagnostics.Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub frmStaticCache_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Try
			Dim MaxChan As Integer
			Dim Chan As Integer

			' Reset on every load so that a refresh is requested only for changes made during this
			' showing of the form.
			m_MainNeedsRefresh = False

			Me.Icon = My.Resources.BoxGray

			Me.CodeSorter = New clsListViewSorter
			Me.ConfSorter = New clsListViewSorter

			'Get the original height of the form for either case
			Me.ConflictsHeight = Me.Height
			' Removes the conflict list, its label and twice the gap between them from the full
			' height. With Height 500, list height 150 at Top 320 and label height 13 at Top 300,
			' the gap is 320-300-13 = 7, so NormalHeight = 500-150-13-14 = 323.
			Me.NormalHeight = Me.Height - Me.lvConflicts.Height - Me.lblConflicts.Height - (2 * (Me.lvConflicts.Top - Me.lblConflicts.Top - Me.lblConflicts.Height))

			'Set the initial UI state
			Me.SetConflictState(False)

			' Must run before LoadData: GetDevTypeDesc looks descriptions up in cboDevType, so any
			' type not added there shows as Unknown in the list.
			Me.SetAvailableDevTypes()

			' Limits typing to the code length that VerifyData later requires exactly.
			Me.txtDialCode.MaxLength = modVIPTool.CURRENT_CODE_LENGTH

			'Add the aggregate maximum number of channels that can be represented by the current table - the current max channel
			Me.cboChannel.Items.Clear()
            ' Offers at least 8 channels, or more if the boxes or the existing entries need them.
            ' Stored channels are zero-based combo indexes, so the highest stored one plus one is
            ' the count needed. A stored maximum of 9 gives 10, and the combo then lists 1 to 10.
            MaxChan = 8
            Dim MaxDbChan As Integer = dbAccess.Boxes_GetMaxChannelsForCache()
            Dim MaxUsedChan As Integer = dbAccess.StaticCache_GetMaxChannel() + 1
			If MaxDbChan > MaxChan Then MaxChan = MaxDbChan
			If MaxUsedChan > MaxChan Then MaxChan = MaxUsedChan

			For Chan = 1 To MaxChan
				Me.cboChannel.Items.Add(Chan)
			Next Chan

			' Index 0 is channel 1; entries store the selected index, not the displayed number.
			Me.cboChannel.SelectedIndex = 0

			'Get a list of all known box names (by mac)
			dbAccess.Boxes_GetAllNames(m_BoxNames)

            ' Filled last because AddListItem needs the device-type combo and conflict rows need
            ' m_BoxNames.
            Me.LoadData()

		Catch ex As System.Exception
			System.Diagnostics.Trace.WriteLine(ex.ToString)
		Finally
			' Re-enabled even if loading failed part way, so the form still responds to
			' selections.
			Me.IgnoreClicks = False

		End Try
	End Sub

	''' <summary>
	''' Refreshes the main form only when something committed here may have changed what it shows;
	''' the wait cursor covers that refresh and is reset in Finally.
	''' </summary>
	Private Sub frmStaticCache_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            If m_MainNeedsRefresh Then
                Me.Cursor = Cursors.WaitCursor
                frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
            End If
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

	Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
		Try
			Me.Close()
		Catch ex As System.Exception
			System.Diagnostics.Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Adds a new entry from the edit fields. It verifies the input, then inserts the entry and
	''' marks boxes using that code for update in one transaction. After a commit it appends the row
	''' directly instead of reloading.
	''' </summary>
	Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click
		Dim bGoodData As Boolean
        Dim MsgShown As Boolean
		Dim DialCode As String
		Dim IPAddr As String
		Dim Channel As Integer
		Dim DevType As Integer
		Dim bResult As Boolean
		Dim TransKey As String = ""

		Try
			'Track whether or not an entry was actually added to the db
			bResult = False

			DialCode = Trim(Me.txtDialCode.Text)
			' An empty or blank dial code does nothing, with no message; any other text goes
			' through VerifyData, which shows its own message on failure.
			If Len(DialCode) > 0 Then
				'Perform the edit checks
                If Me.VerifyData(MsgShown, "") Then
                    bGoodData = True
                    'Add the item
                    Me.Cursor = Cursors.WaitCursor

                    'Collect the values
                    DialCode = Me.txtDialCode.Text
                    IPAddr = Me.txtIPAddr.Text
                    ' The stored channel is the zero-based combo index; channel 3 on screen is
                    ' stored as 2, and AddListItem adds 1 back for display.
                    Channel = Me.cboChannel.SelectedIndex
                    DevType = CType(Me.cboDevType.SelectedItem, dbDevType).DevType

                    'Build the static cache entry
                    Dim CacheEntry As New dbStaticCache
                    ' Entries entered here carry this fixed MAC value rather than one taken from a
                    ' device.
                    CacheEntry.MacNum = "00-00-00-00-00-00"  'placeholder
                    CacheEntry.DialCode = DialCode
                    CacheEntry.IPAddr = IPAddr
                    CacheEntry.Channel = Channel
                    CacheEntry.DevType = DevType

                    'Keep track of the dial code being added
                    Dim modifiedCodes As New HashSet(Of String)
                    ' A single-code set, passed to the same box-marking call that
                    ' PerformDeleteSelected uses with many codes.
                    modifiedCodes.Add(DialCode)

                    ' Each later step runs only while bGoodData is still True; any failure before
                    ' the commit rolls the whole transaction back, so the entry and the box flags
                    ' are saved together or not at all.
                    If Not dbAccess.Transaction_Begin(TransKey) Then
                        bGoodData = False

                    Else
                        If bGoodData Then
                            If Not dbAccess.StaticCache_Add(CacheEntry) Then
                                bGoodData = False
                            End If
                        End If

                        If bGoodData Then
                            If Not dbAccess.Boxes_SetUpdateRequiredForStaticCache(modifiedCodes) Then
                                bGoodData = False
                            End If
                        End If

                        If Not bGoodData Then
                            ' Nothing reached the list yet, so only the database needs undoing.
                            dbAccess.Transaction_Rollback()

                        Else
                            If Not dbAccess.Transaction_Commit Then
                                bGoodData = False

                            Else
                                bResult = True
                                ' The list row is added with no conflict colouring; conflicts for
                                ' a new code show up only after a later LoadData.
                                Me.m_MainNeedsRefresh = True

                                'Call the local sub to add the item to the list
                                AddListItem(DialCode, IPAddr, Channel, DevType, False)

                                'Reset the caption on the form (to update the count of entries listed)
                                SetFormCaption()

                                'Clear the selection
                                Me.lvCodes.SelectedItems.Clear()

                                'Reset the fields
                                Me.txtDialCode.Text = ""
                                ' Clearing the fields prepares for the next entry; the list
                                ' selection was cleared just before so the selection handler does
                                ' not refill them.
                                Me.txtIPAddr.Text = ""
                                ' A width of -2 auto-sizes the device description column to its
                                ' header and contents after the new row.
                                Me.lvCodes.Columns(3).Width = -2
                            End If

                        End If
                    End If
				End If

				' The generic message covers transaction and database failures; it is skipped when
				' VerifyData or the conflict dialog has already told the user.
				If Not bResult AndAlso Not MsgShown Then
					Me.Cursor = Cursors.Default
					MsgBox("This entry could not be added to the phone book at this time.", MsgBoxStyle.Exclamation, "Data Error")
				End If

			End If

		Catch ex As System.Exception
			' Rolls back by key in case the exception came after Transaction_Begin had opened the
			' transaction.
			dbAccess.Transaction_Rollback(TransKey)
			System.Diagnostics.Trace.WriteLine(ex.ToString)
		Finally
			Me.Cursor = Cursors.Default
		End Try
	End Sub

	''' <summary>
	''' Deletes the selected entries after a confirmation worded for one or many. The work is done
	''' in PerformDeleteSelected, which reports partial failure through its return value.
	''' </summary>
	Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
		Dim sMsg As String
		Dim sTitle As String
		Dim ActiveName As String = ""
        Dim ItemCount As Integer

		Try
			If Me.ActiveControl IsNot Nothing Then
				' Remembered before the dialog and the delete, because either may move focus away
				' from the button.
				ActiveName = UCase(Me.ActiveControl.Name)
			End If

			ItemCount = Me.lvCodes.SelectedItems.Count

			If ItemCount > 0 Then
				If ItemCount = 1 Then
					sTitle = "Delete Entry"
					sMsg = "Delete the selected phone book entry from the system?"
				Else
					sTitle = "Delete Entries"
					sMsg = "Delete the selected phone book entries from the system?"
				End If

				' Combining Critical with Question uses the bitwise OR of the two icon flags; only
				' the Yes result proceeds.
				If MsgBox(sMsg, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, sTitle) = MsgBoxResult.Yes Then
					If Not Me.PerformDeleteSelected() Then
						If ItemCount = 1 Then
							sMsg = "The selected entry could not be properly removed at this time."
						Else
							sMsg = "The selected entries could not be properly removed at this time."
						End If
						MsgBox(sMsg, MsgBoxStyle.Exclamation, "Data Error")
					End If
					'********************************************************************
					' Some windows systems will disable a control without changing focus
					' after an action causes a disfunctional or hidden control state.
					' This check is designed to handle these cases.
					'********************************************************************
					If ActiveName = Me.cmdDelete.Name.ToUpper AndAlso Me.cmdDelete.Enabled Then Me.cmdDelete.Focus()
				End If
			End If

		Catch ex As System.Exception
			System.Diagnostics.Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Removes every entry after confirmation; DefaultButton2 makes No the default, so pressing
	''' Enter does not wipe the phone book.
	''' </summary>
	Private Sub cmdDeleteAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDeleteAll.Click
		Try
			If Me.lvCodes.Items.Count > 0 Then
				If MsgBox("Delete all phone book entries from the system?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2, "Delete All Entries") = MsgBoxResult.Yes Then
					If Not PerformDeleteAll() Then
						MsgBox("All phone book entries could not be properly removed at this time.", MsgBoxStyle.Exclamation, "Data Error")
					End If
				End If
			End If

		Catch ex As System.Exception
			System.Diagnostics.Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Rebuilds the phone book from the detected devices inside one transaction, then reloads the
	''' list. bMakeUpdatesVisible limits the failure message to runs the user confirmed, so
	''' answering No stays silent.
	''' </summary>
	Private Sub cmdRebuild_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRebuild.Click
        Dim bGoodData As Boolean
        Dim bMsgShown As Boolean
		Dim TransKey As String = ""
		Dim bMakeUpdatesVisible As Boolean

		Try
			bGoodData = True

			'Keep track of whether or not any updates have been made (and should be visible)
			bMakeUpdatesVisible = False

            'Make sure the user REALLY wants to do this, by prompting them for verification...
            If MsgBox("Rebuild the Phone Book from scratch using data from the currently detected devices?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2, "Rebuild Phone Book") = MsgBoxResult.Yes Then
                'If so, then reset the update visibility flag
                bMakeUpdatesVisible = True

                Me.Cursor = Cursors.WaitCursor

                ' Read before the transaction starts and passed to StaticCache_Build.
                Dim EnforceCodeLength As Integer = GetEnforceCodeLength()

                If Not dbAccess.Transaction_Begin(TransKey) Then
                    bGoodData = False

                Else
                    If Not dbAccess.StaticCache_Build(bMsgShown, True, EnforceCodeLength) Then
                        bGoodData = False
                    End If

                    If Not bGoodData Then
                        dbAccess.Transaction_Rollback()

                    Else
                        If Not dbAccess.Transaction_Commit Then
                            bGoodData = False

                        Else
                            ' The main form refresh is requested only when the build reports
                            ' bMsgShown; the list itself is always reloaded after a commit.
                            If bMsgShown Then Me.m_MainNeedsRefresh = True
                            Me.LoadData()
                        End If

                    End If
                End If
            End If

		Catch ex As System.Exception
			bGoodData = False
			dbAccess.Transaction_Rollback(TransKey)
			System.Diagnostics.Trace.WriteLine(ex.ToString)
		Finally
			Me.Cursor = Cursors.Default
			' And rather than AndAlso is harmless here because both operands are plain Boolean
			' variables.
			If bMakeUpdatesVisible And Not bGoodData Then
                MsgBox("The phone book could not be completely rebuilt at this time.", MsgBoxStyle.Exclamation, "Data Error")
			End If

		End Try
	End Sub

	''' <summary>
	''' Resolves a conflict by copying the chosen conflict row's IP, channel and type into the edit
	''' fields, keeping the selected code. It then runs the normal update path, so every VerifyData
	''' check still applies. Both lists need exactly one selected row, otherwise nothing happens.
	''' </summary>
	Private Sub cmdSelect_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelect.Click
		Dim ConfItem As System.Windows.Forms.ListViewItem
		Dim DevType As Integer
		Dim Chan As Integer
		Dim bGoodData As Boolean

		Try
			'Make sure that there is a current selection
			If (Me.lvConflicts.SelectedItems.Count = 1) And (Me.lvCodes.SelectedItems.Count = 1) Then
				'Can Continue...
				bGoodData = True

				'Set the GUI value for the dial code
				Me.txtDialCode.Text = Me.lvCodes.SelectedItems(0).Text

				'Get the newly selected conflict item
				ConfItem = Me.lvConflicts.SelectedItems(0)

				'Set the GUI value for IP address
				Me.txtIPAddr.Text = ConfItem.SubItems(IPCol).Text

				'Get the index of the selected channel
				Chan = CInt(Val(ConfItem.SubItems(ChannelCol).Text) - 1)
				' With an empty channel combo the channel check is skipped and the current
				' selection stays; otherwise a displayed channel of "3" becomes index 2 and must
				' lie within the combo.
				If Me.cboChannel.Items.Count > 0 Then
					If (Chan >= 0) And (Chan < (Me.cboChannel.Items.Count)) Then
						'Set the GUI value for channel
						Me.cboChannel.SelectedIndex = Chan
					Else
						'Data out of range
						bGoodData = False
					End If
				End If

				'Get the dev type
				DevType = CInt(Val(ConfItem.SubItems(DevValCol).Text))

				'Attempt to set the matching device type
				If Not SelectDeviceType(DevType) Then
					' SelectDeviceType also fails for types filtered out of cboDevType, so such a
					' row cannot be used.
					bGoodData = False
				End If

				' cmdUpdate_Click reads the still-selected lvCodes row as the code being changed,
				' so the selection must not be cleared before this call.
				If bGoodData Then
					'Automatically update the code
					Me.cmdUpdate_Click(Me.cmdUpdate, New System.EventArgs)
				Else
					'Notify the user if the change could not be made
					MsgBox("The selected entry cannot be used to resolve the conflicts.", MsgBoxStyle.Exclamation, "Invalid Data")
				End If
			End If

		Catch ex As System.Exception
			System.Diagnostics.Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Saves the edit fields over the single selected entry. It verifies the input with the old
	''' code as CurrentCode and applies StaticCache_Modify in a transaction. After a commit the row
	''' is updated in place and re-sorted rather than reloaded.
	''' </summary>
	Private Sub cmdUpdate_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUpdate.Click
		Dim bGoodData As Boolean
		Dim bMsgShown As Boolean
		Dim DialCode As String
        Dim TransKey As String = ""
        Dim CurrentCode As String

		Try
			' Only one selected row can be edited; with none or several the handler does nothing,
			' matching the disabled Update button.
			If Me.lvCodes.SelectedItems.Count = 1 Then
				bGoodData = True

				Dim ListItem As System.Windows.Forms.ListViewItem = Me.lvCodes.SelectedItems(0)
                CurrentCode = ListItem.Text

                ' Passing the row's current code lets the user save without changing the code and
                ' skips the already-exists check for it.
                If Not Me.VerifyData(bMsgShown, CurrentCode) Then
                    bGoodData = False

                Else
                    Me.Cursor = Cursors.WaitCursor

                    'Collect the values
                    DialCode = Me.txtDialCode.Text
                    Dim IPAddr As String = Me.txtIPAddr.Text
                    Dim Channel As Integer = Me.cboChannel.SelectedIndex
                    Dim DevType As Integer = CType(Me.cboDevType.SelectedItem, dbDevType).DevType

                    Dim EnforceCodeLength As Integer = GetEnforceCodeLength()

                    Dim ConflictsDeleted As Boolean

                    If Not dbAccess.Transaction_Begin(TransKey) Then
                        bGoodData = False

                    Else
                        If bGoodData Then
                            ' ConflictsDeleted is returned through the call and decides below
                            ' whether the main form must refresh.
                            If Not dbAccess.StaticCache_Modify(DialCode, IPAddr, Channel, DevType, CurrentCode, EnforceCodeLength, ConflictsDeleted) Then
                                bGoodData = False
                            End If
                        End If

                        If Not bGoodData Then
                            dbAccess.Transaction_Rollback()

                        Else
                            If Not dbAccess.Transaction_Commit Then
                                bGoodData = False

                            Else
                                ' Without deleted conflicts the main form is not marked for
                                ' refresh.
                                If ConflictsDeleted Then
                                    Me.m_MainNeedsRefresh = True
                                End If

                                'Resave the code to the GUI object
                                ListItem.Text = DialCode

                                'Update the remaining values
                                ListItem.SubItems(Me.IPCol).Text = IPAddr
                                ' Stored channel 2 is shown as "3", the same conversion
                                ' AddListItem uses.
                                ListItem.SubItems(Me.ChannelCol).Text = CStr(Channel + 1)
                                ListItem.SubItems(Me.DevDescCol).Text = Me.GetDevTypeDesc(DevType)
                                ListItem.SubItems(Me.DevValCol).Text = CStr(DevType)

                                'Reset its subitem color value(s)
                                ListItem.SubItems(Me.CodeCol).ForeColor = System.Drawing.SystemColors.WindowText
                                ' Conflict and unknown-type colours are reset because the row now
                                ' reflects freshly validated values.
                                ListItem.SubItems(Me.IPCol).ForeColor = System.Drawing.SystemColors.WindowText
                                ListItem.SubItems(Me.ChannelCol).ForeColor = System.Drawing.SystemColors.WindowText
                                ListItem.SubItems(Me.DevDescCol).ForeColor = System.Drawing.SystemColors.WindowText

                                'Sort the list
                                Me.lvCodes.Sort()

                                'Erase the selection so the user can continue with their edits
                                Me.lvCodes.SelectedItems.Clear()
                            End If

                        End If
                    End If
                End If

				'Notify the user if the change could not be made
				If Not bGoodData And Not bMsgShown Then
					' Marked shown so the selection is kept below and the user can correct the
					' fields.
					bMsgShown = True
					Me.Cursor = Cursors.Default
					MsgBox("The phone book entry could not be completely updated at this time.", MsgBoxStyle.Exclamation, "Data Error")
				End If

				'Clear the selection unless a message was shown
				If Not bMsgShown Then
					' Clearing the selection fires the selection handler, which empties the fields
					' and hides the conflict list; after a shown message the selection is left
					' alone so the entered values stay.
					Me.lvCodes.SelectedItems.Clear()
				End If
			End If

		Catch ex As System.Exception
			dbAccess.Transaction_Rollback(TransKey)
			System.Diagnostics.Trace.WriteLine(ex.ToString)
		Finally
			Me.Cursor = Cursors.Default

		End Try
	End Sub

	''' <summary>
	''' Sorts lvCodes by the clicked column. The IP and channel columns pass extra flags to the
	''' sorter, and the IP subitems carry the Tag built by BuildIPSeq. IgnoreClicks is raised during
	''' the sort so the selection handler does not run meanwhile.
	''' </summary>
	Private Sub lvCodes_ColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvCodes.ColumnClick
		Try
			Me.IgnoreClicks = True
			'Get the clicked column header
			Select Case eventArgs.Column
				Case Me.IPCol
					Me.CodeSorter.SortOnColumnClick(Me.lvCodes, eventArgs.Column, False, True)

				Case Me.ChannelCol
					Me.CodeSorter.SortOnColumnClick(Me.lvCodes, eventArgs.Column, True)

				Case Else
					Me.CodeSorter.SortOnColumnClick(Me.lvCodes, eventArgs.Column)

			End Select
		Catch ex As System.Exception
			System.Diagnostics.Trace.WriteLine(ex.ToString)
		Finally
			Me.IgnoreClicks = False
		End Try
	End Sub

	''' <summary>
	''' Re-runs the selection handler so that double-clicking a row restores its stored values into
	''' the fields, even after the user has edited them, without the selection changing.
	''' </summary>
	Private Sub lvCodes_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvCodes.DoubleClick
		Try
			Me.lvCodes_SelectedIndexChanged(Me.lvCodes, New System.EventArgs)
		Catch ex As System.Exception
			System.Diagnostics.Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Lets the Delete key act like the Delete button, including its confirmation dialog.
	''' </summary>
	Private Sub lvCodes_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles lvCodes.KeyDown
		Try
			'========================================================================
			' Initiate a code delete when the delete keys is pressed, provided that
			'  there is a selected code item
			'========================================================================
			If eventArgs.KeyCode = System.Windows.Forms.Keys.Delete Then
				If Me.lvCodes.SelectedItems.Count > 0 Then
					Me.cmdDelete_Click(Me.lvCodes, New System.EventArgs)
				End If
			End If
		Catch ex As System.Exception
			System.Diagnostics.Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Keeps the edit fields, the buttons and the conflict panel in step with lvCodes' selection.
	''' One selected row fills the fields. When StaticCache_GetAllForCode returns entries for that
	''' code, a current-values row and one row per entry are shown in lvConflicts.
	''' </summary>
	Private Sub lvCodes_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvCodes.SelectedIndexChanged
		Dim CacheItem As dbStaticCache
		Dim DialCode As String = ""
        Dim IPAddr As String = ""
        Dim Chan As Integer = -1
		Dim DevType As Integer = -1
        Dim bConflictsShown As Boolean
		Dim CacheEntries As List(Of dbStaticCache) = Nothing

		Try
			' Skipped while the list is being rebuilt or sorted; LoadData calls this handler
			' itself once it has finished.
			If Not Me.IgnoreClicks Then
				'Do not update the screen while processing the clicks
				Me.lvConflicts.BeginUpdate()

				'Clear the existing details from the form
				Me.lvConflicts.ListViewItemSorter = Nothing
				' The sorter is detached first so the rows added below are not sorted one at a
				' time; SortListView sorts them once at the end.
				Me.lvConflicts.Items.Clear()

				' No selection leaves nothing to edit or delete.
				If Me.lvCodes.SelectedItems.Count = 0 Then
					Me.txtDialCode.Text = ""
					Me.txtIPAddr.Text = ""
					Me.cmdUpdate.Enabled = False
                    Me.cmdDelete.Enabled = False

				ElseIf Me.lvCodes.SelectedItems.Count > 1 Then
					Me.txtDialCode.Text = ""
					Me.txtIPAddr.Text = ""
					Me.cmdUpdate.Enabled = False
                    Me.cmdDelete.Enabled = True

				Else
					Dim SelItem As System.Windows.Forms.ListViewItem = Me.lvCodes.SelectedItems.Item(0)

					Me.cmdUpdate.Enabled = True
					Me.cmdDelete.Enabled = True

					'Display the received information
					DialCode = SelItem.Text
                    IPAddr = SelItem.SubItems(Me.IPCol).Text
                    ' The displayed channel is one-based; "1" becomes index 0. A non-numeric text
                    ' gives Val 0 and index -1, which the range check below skips.
                    Chan = CInt(Val(SelItem.SubItems(Me.ChannelCol).Text) - 1)
					DevType = CInt(Val(SelItem.SubItems(Me.DevValCol).Text))

                    Me.txtDialCode.Text = DialCode
                    Me.txtIPAddr.Text = IPAddr
                    If Me.cboChannel.Items.Count > 0 Then
                        If (Chan >= 0) And (Chan < (Me.cboChannel.Items.Count)) Then
                            Me.cboChannel.SelectedIndex = Chan
                        End If
                    End If
                    ' An unknown type leaves cboDevType with no selection, which VerifyData later
                    ' rejects.
                    SelectDeviceType(DevType)

					'check for associated conflicts
					If dbAccess.StaticCache_GetAllForCode(DialCode, True, CacheEntries) AndAlso CacheEntries.Count > 0 Then
						'Show the conflicts now
						bConflictsShown = True

						'First, add a placeholder for the current code (so we can see what the user changes)
                        Me.AddConflictListItem("", IPAddr, Chan, DevType, True)

                        ' The first row shows the values currently stored for the code, so the
                        ' user can compare them with each alternative.
                        For Each CacheItem In CacheEntries
                            Me.AddConflictListItem(CacheItem.MacNum, CacheItem.IPAddr, CacheItem.Channel, CacheItem.DevType, False)
                        Next CacheItem

                        ' Auto-sizes the conflict list's description column to the new contents.
                        Me.lvConflicts.Columns(3).Width = -2
                    End If
                End If

                'Re-sort the conflicts (and set the form state)
                Me.ConfSorter.SortListView(Me.lvConflicts)
                ' Resizes the form even when nothing is selected, which hides the panel when the
                ' selection is cleared.
                Me.SetConflictState(bConflictsShown)
            End If

        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        Finally
            Me.lvConflicts.EndUpdate()

        End Try
    End Sub

	''' <summary>
	''' Same column-specific sorting as lvCodes, but on the separate conflict sorter.
	''' </summary>
	Private Sub lvConflicts_ColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvConflicts.ColumnClick
		Try
			'Get the clicked column header
			Select Case eventArgs.Column
				Case Me.IPCol
					Me.ConfSorter.SortOnColumnClick(Me.lvConflicts, eventArgs.Column, False, True)

				Case Me.ChannelCol
					Me.ConfSorter.SortOnColumnClick(Me.lvConflicts, eventArgs.Column, True)

				Case Else
					Me.ConfSorter.SortOnColumnClick(Me.lvConflicts, eventArgs.Column)

			End Select
		Catch ex As System.Exception
			System.Diagnostics.Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Filters dial-code keystrokes through Allow_Digits_Only; a key the helper sets to zero is
	''' marked handled and never reaches the box.
	''' </summary>
	Private Sub TextBoxKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtDialCode.KeyPress
		Dim KeyAscii As Integer

		Try
			KeyAscii = AscW(eventArgs.KeyChar)
			Call modUtility.Allow_Digits_Only(KeyAscii)
			If KeyAscii = 0 Then eventArgs.Handled = True
		Catch ex As System.Exception
			System.Diagnostics.Trace.WriteLine(ex.ToString)
			' On an exception the key is swallowed rather than let through unchecked.
			eventArgs.Handled = True
		End Try
	End Sub

	''' <summary>
	''' Same filtering as the dial code box, using the IP character rule instead of digits only.
	''' </summary>
	Private Sub txtIPAddr_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtIPAddr.KeyPress
		Dim KeyAscii As Integer

		Try
			KeyAscii = AscW(e.KeyChar)
			Call modUtility.Allow_IPDigits_Only(KeyAscii)
			If KeyAscii = 0 Then e.Handled = True

		Catch ex As System.Exception
			System.Diagnostics.Trace.WriteLine(ex.ToString)
			e.Handled = True
		End Try
	End Sub

	''' <summary>
	''' Appends one row to lvCodes, with columns in the order of the column constants. Channel is
	''' shown one-based and the IP subitem's Tag holds the sequence string used for sorting. Returns
	''' False only when building or adding the row throws.
	''' </summary>
	Private Function AddListItem(ByVal DialCode As String, ByVal IPAddr As String, ByVal Channel As Integer, ByVal DevType As Integer, ByVal HasConflicts As Boolean) As Boolean
		Try
			Dim DevDesc As String = GetDevTypeDesc(DevType)
			Dim ListItem As System.Windows.Forms.ListViewItem
			Dim sIPSeq As String = DeviceSupport.BuildIPSeq(IPAddr)

			'Build the listview item
			ListItem = New System.Windows.Forms.ListViewItem(DialCode)
			' Needed so the per-subitem ForeColor values set below take effect; otherwise the
			' item's own style would apply to all columns.
			ListItem.UseItemStyleForSubItems = False
			ListItem.SubItems.Add(IPAddr)
			ListItem.SubItems(Me.IPCol).Tag = sIPSeq
			ListItem.SubItems.Add(CStr(Channel + 1))
			ListItem.SubItems.Add(DevDesc)
			ListItem.SubItems.Add(CStr(DevType))
			'========================================================================
			'  If appropriate, set a visual indicator on srce code LIs, that indicates
			'   the presence of a conflict
			'========================================================================
			If HasConflicts Then
				' Only the code column is coloured, marking codes reported by
				' StaticCache_GetCodesWithConflicts.
				ListItem.SubItems(Me.CodeCol).ForeColor = CONF_COLOR
			End If

			'====================================================================
			'  If the device type (and description) are not currently-known, 
			'    then indicate this in the GUI and leave as is
			'====================================================================
			If DevDesc = "" Then
				ListItem.SubItems(Me.DevDescCol).ForeColor = CONF_COLOR
				ListItem.SubItems(Me.DevDescCol).Text = "Unknown"
			End If

			'Add the item to the list view
			Me.lvCodes.Items.Add(ListItem)

			AddListItem = True
		Catch ex As System.Exception
			System.Diagnostics.Trace.WriteLine(ex.ToString)
			AddListItem = False
		End Try
	End Function

	''' <summary>
	''' Appends one row to lvConflicts in the same column layout as AddListItem. The first column
	''' shows a label instead of a code: the current-values label, else the box name for the MAC,
	''' else the MAC itself.
	''' </summary>
	Private Function AddConflictListItem(ByVal MacNum As String, ByVal IPAddr As String, ByVal Channel As Integer, ByVal DevType As Integer, ByVal IsCurrent As Boolean) As Boolean
		Dim DevDesc As String
        Dim bName As String

		Try
			If IsCurrent Then
                bName = " CURRENT VALUES"
            Else
                bName = ""

                ' A MAC with no known name, or with an empty stored name, falls through to the MAC
                ' string.
                If m_BoxNames IsNot Nothing Then
                    If m_BoxNames.ContainsKey(MacNum) Then
                        bName = m_BoxNames(MacNum)
                    End If
                End If

                If bName = "" Then bName = MacNum
            End If

			DevDesc = GetDevTypeDesc(DevType)
			Dim IPSeq As String = DeviceSupport.BuildIPSeq(IPAddr)
			Dim LI As New System.Windows.Forms.ListViewItem(bName)
			LI.UseItemStyleForSubItems = False
			LI.SubItems.Add(IPAddr)
			LI.SubItems(Me.IPCol).Tag = IPSeq
			LI.SubItems.Add(CStr(Channel + 1))
			LI.SubItems.Add(DevDesc)
			LI.SubItems.Add(CStr(DevType))
			If IsCurrent Then
                ' Colours only the current-values row, so it stands apart from the alternatives.
                LI.SubItems(Me.CodeCol).ForeColor = WORK_COLOR
            End If
			'====================================================================
			'  If the device type (and description) are not currently-known, 
			'    then indicate this in the GUI and leave as is
			'====================================================================
			If DevDesc = "" Then
				LI.SubItems(Me.DevDescCol).ForeColor = CONF_COLOR
                LI.SubItems(Me.DevDescCol).Text = "Unknown"
            End If
            Me.lvConflicts.Items.Add(LI)

			AddConflictListItem = True

		Catch ex As System.Exception
			System.Diagnostics.Trace.WriteLine(ex.ToString)
			AddConflictListItem = False

		End Try
	End Function

	''' <summary>
	''' Looks the description up by a linear scan of the items in cboDevType, returning the first
	''' match. Types that the combo does not offer, or any exception, give an empty string, which
	''' callers display as Unknown.
	''' </summary>
	Private Function GetDevTypeDesc(ByVal DevType As Integer) As String
		Dim Desc As String
		Dim arrCombo As dbDevType
		Dim loopTo As Integer
		Dim I As Integer

		Try
			Desc = ""

			If Me.cboDevType.Items.Count > 0 Then
				loopTo = Me.cboDevType.Items.Count - 1
				For I = 0 To loopTo
					arrCombo = CType(Me.cboDevType.Items(I), dbDevType)
					If arrCombo.DevType = DevType Then
						'Make a match, exit the loop
						Desc = arrCombo.Description
						Exit For
                    End If
                Next I
            End If

            GetDevTypeDesc = Desc
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            GetDevTypeDesc = ""
        End Try
    End Function

	''' <summary>
	''' Reloads lvCodes from StaticCache_GetAll, colours codes that have conflicts, and sorts
	''' ascending by code. Its Finally block always updates the caption and re-runs the selection
	''' handler. A failed conflict lookup still loads the rows, only without colouring, but the
	''' function then returns False.
	''' </summary>
	Private Function LoadData() As Boolean
		Dim bSuccess As Boolean
		Dim DialCode As String
		Dim IPAddr As String
		Dim Channel As Integer
		Dim DevType As Integer
		Dim HasConflicts As Boolean
		Dim CodesWithConflicts As HashSet(Of String) = Nothing
		Dim CacheEntries As List(Of dbStaticCache) = Nothing
		Dim bIgnore As Boolean

		Try
			bSuccess = True

			'Disable response to clicks
			bIgnore = Me.IgnoreClicks
			' The previous value is saved and restored in Finally, so a call made during Load
			' leaves the flag as Load expects.
			Me.IgnoreClicks = True

			'Do not update the screen while processing the clicks
			Me.lvCodes.BeginUpdate()

			'Clear the existing codes from the form
            Me.lvCodes.ListViewItemSorter = Nothing
            ' With the sorter detached, clearing and adding many rows does not re-sort after each
            ' one.
            Me.lvCodes.Items.Clear()

            'Reset the column width before modifying
            Me.lvCodes.Columns(3).Width = -2

            'Load the current code list
            If Not dbAccess.StaticCache_GetAll(String.Empty, False, CacheEntries) Then
                ' No rows are added when the read fails, leaving an empty list.
                bSuccess = False

            ElseIf CacheEntries.Count > 0 Then
                'Get the list of entries with conflicts, if appropriate
                If Not dbAccess.StaticCache_GetCodesWithConflicts(CodesWithConflicts) Then
                    ' CodesWithConflicts may then be Nothing; the check below treats that as no
                    ' conflicts.
                    bSuccess = False
                End If

                'Add the data to the listview
                Dim CData As dbStaticCache
                For Each CData In CacheEntries
                    HasConflicts = False

                    'Get the current code item from the dataset
                    DialCode = CData.DialCode
                    IPAddr = CData.IPAddr
                    Channel = CData.Channel
                    DevType = CData.DevType

                    'Determine if any conflicts exist for this code
                    If CodesWithConflicts IsNot Nothing Then
                        ' Matching is by dial code string, so every row with a code in the set is
                        ' coloured.
                        HasConflicts = CodesWithConflicts.Contains(DialCode)
                    End If

                    'Add the list item to the GUI list
                    If Not AddListItem(DialCode, IPAddr, Channel, DevType, HasConflicts) Then
                        ' A single failed row does not stop the loop; the remaining rows are still
                        ' added.
                        bSuccess = False
                    End If
                Next CData
            End If

            'Reset the column width after modifying the list
            Me.lvCodes.Columns(3).Width = -2

            'Sort the list on the dial code
            Me.CodeSorter.ColumnForSort = CodeCol
            ' Resets the sorter to code order, overriding any column the user had clicked before
            ' the reload.
            Me.CodeSorter.OrderForSort = SortOrder.Ascending
            Me.CodeSorter.IsNumericColumn = False
            Me.CodeSorter.SortListView(Me.lvCodes)

        Catch ex As System.Exception
            bSuccess = False
            System.Diagnostics.Trace.WriteLine(ex.ToString)

        Finally
            ' Painting resumes, the caption count is refreshed and the detail panel is brought
            ' into step, all even after an exception.
            Me.lvCodes.EndUpdate()

            Me.SetFormCaption()
            Me.IgnoreClicks = bIgnore

            'Update the screen to match any current selection (or lack of one)
            Me.lvCodes_SelectedIndexChanged(Me.lvCodes, New System.EventArgs)
		End Try

		' Assigned after the Try block, so an exception above yields False through bSuccess.
		LoadData = bSuccess
	End Function

	''' <summary>
	''' Deletes all entries in one transaction. Boxes are marked for update by the static-cache
	''' condition only when something was deleted. The list is cleared only after a successful
	''' commit.
	''' </summary>
	Private Function PerformDeleteAll() As Boolean
		Dim bResult As Boolean
        Dim bGoodData As Boolean
        Dim bDeletedCodes As Boolean
		Dim TransKey As String = ""

		Try
            bGoodData = True
            bDeletedCodes = False

			'Start the cursor spinning
            Me.Cursor = Cursors.WaitCursor

            If Not dbAccess.Transaction_Begin(TransKey) Then
                bGoodData = False

            Else
                If bGoodData Then
                    ' bDeletedCodes comes back through the call and records whether any entries
                    ' existed to delete.
                    If Not dbAccess.StaticCache_DeleteAll(bDeletedCodes) Then
                        bGoodData = False
                    End If
                End If

                If bGoodData AndAlso bDeletedCodes Then
                    ' Skipped when nothing was deleted, so an already empty phone book causes no
                    ' box updates.
                    If Not dbAccess.Boxes_SetUpdateRequiredForDevCondition(DeviceEnums.DevConditionTypes.StaticCache) Then
                        bGoodData = False
                    End If
                End If

                If Not bGoodData Then
                    dbAccess.Transaction_Rollback()

                Else
                    If Not dbAccess.Transaction_Commit Then
                        bGoodData = False

                    Else
                        'This point-of-no-return could be debated to fall anywhere from this point
                        '  through the updating of the listview, so we'll both clear the
                        '  listview AND set the refresh flag whether or not it has already been
                        '  performed at this point.
                        If bDeletedCodes Then
                            ' After the commit the database change stands, so the flag and list
                            ' clearing follow even if the GUI update below fails.
                            Me.m_MainNeedsRefresh = True
                        End If

                        Try
                            Me.lvCodes.BeginUpdate()
                            Me.lvCodes.Items.Clear()

                        Catch ex As System.Exception
                            System.Diagnostics.Trace.WriteLine(ex.ToString)

                        Finally
                            Me.lvCodes.EndUpdate()
                            ' Runs in Finally so the caption and detail panel reflect the emptied
                            ' list even if clearing throws.
                            RefreshAfterDelete()

                        End Try
                    End If
                End If
            End If

            bResult = bGoodData

        Catch ex As System.Exception
            dbAccess.Transaction_Rollback(TransKey)
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            bResult = False
        Finally
            Me.Cursor = Cursors.Default
        End Try

        PerformDeleteAll = bResult
    End Function

    ''' <summary>
    ''' Deletes each selected row in its own transaction, inside a multi-transaction bracket. A
    ''' failure on one row does not stop the others. Committed rows are removed from the list
    ''' afterwards, and boxes using their codes are marked for update once. Returns False if any
    ''' step failed, even when some rows were deleted.
    ''' </summary>
    Private Function PerformDeleteSelected() As Boolean
        Dim bResult As Boolean
        Dim bFailure As Boolean
        Dim DialCode As String
        Dim bGoodData As Boolean
        Dim bDeleted As Boolean
        Dim TransKey As String = ""

        Try
            bFailure = False
            Me.Cursor = Cursors.WaitCursor

            'Keep track of the code table items that can safely be removed from the GUI list after the loop
            Dim removeItems As New List(Of System.Windows.Forms.ListViewItem)

            ' MultiBegin and MultiEnd bracket the per-row transactions; the rows are removed from
            ' the list only after MultiEnd succeeds.
            If Not dbAccess.Transaction_MultiBegin() Then
                bFailure = True
            Else
                Try
                    'Keep track of the unique dial code of each entry that was successfully deleted
                    Dim modifiedBoxes As New HashSet(Of String)

                    ' Rows are only collected here; removing them while looping over Items would
                    ' change the collection being enumerated.
                    For Each li As ListViewItem In Me.lvCodes.Items
                        Try
                            ' Cleared each pass so the Catch below never rolls back a transaction
                            ' left from an earlier row.
                            TransKey = ""
                            bGoodData = True
                            bDeleted = False

                            'Only remove the items that are selected
                            If li.Selected Then
                                DialCode = li.Text

                                If Not dbAccess.Transaction_Begin(TransKey) Then
                                    bGoodData = False

                                Else
                                    If bGoodData Then
                                        If Not dbAccess.StaticCache_DeleteEntry(DialCode, bDeleted) Then
                                            bGoodData = False
                                        End If
                                    End If

                                    If Not bGoodData Then
                                        dbAccess.Transaction_Rollback()

                                    Else
                                        If Not dbAccess.Transaction_Commit Then
                                            bGoodData = False

                                        Else
                                            ' Cleared after commit so a later exception on this
                                            ' row cannot roll back a committed delete.
                                            TransKey = ""
                                            removeItems.Add(li)
                                            modifiedBoxes.Add(DialCode)
                                        End If

                                    End If
                                End If
                            End If

                        Catch ex As System.Exception
                            bGoodData = False
                            ' Rolls back only this row's open transaction; rows committed earlier
                            ' stay deleted.
                            dbAccess.Transaction_Rollback(TransKey)
                            System.Diagnostics.Trace.WriteLine(ex.ToString)

                        Finally
                            'Remember any failure of the current attempt
                            If Not bGoodData Then
                                bFailure = True
                            End If

                        End Try
                    Next li

                    'Set all boxes matching the deleted codes to update
                    If modifiedBoxes.Count > 0 Then
                        ' One call covers every code that was deleted, instead of one call per
                        ' row.
                        If Not dbAccess.Boxes_SetUpdateRequiredForStaticCache(modifiedBoxes) Then
                            bFailure = True
                        End If
                    End If

                Catch ex As System.Exception
                    bFailure = True
                    System.Diagnostics.Trace.WriteLine(ex.ToString)
                Finally
                    ' A MultiEnd failure leaves deleted rows in the list and reports failure,
                    ' although their own transactions were already committed.
                    If Not dbAccess.Transaction_MultiEnd Then
                        bFailure = True

                    Else
                        'If any entries have been picked to delete, then remove them from the GUI list
                        If removeItems.Count > 0 Then
                            Try
                                Me.m_MainNeedsRefresh = True
                                Me.lvCodes.BeginUpdate()
                                ' Each ListViewItem removes itself from lvCodes; the selection
                                ' events this raises update the detail panel.
                                For Each li As ListViewItem In removeItems
                                    li.Remove()
                                Next li

                            Catch ex As System.Exception
                                System.Diagnostics.Trace.WriteLine(ex.ToString)

                            Finally
                                Me.lvCodes.EndUpdate()
                                RefreshAfterDelete()

                            End Try

                        End If
                    End If
                End Try
            End If

            ' For example, three rows selected with the second failing: the first and third are
            ' deleted and removed from the list, but the caller shows the failure message.
            bResult = Not bFailure

        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            bResult = False
        Finally
            Me.Cursor = Cursors.Default
        End Try

        PerformDeleteSelected = bResult
    End Function

    ''' <summary>
    ''' Tidies the display after rows are removed: updates the caption, auto-sizes the description
    ''' column and reselects the focused row if nothing remains selected. Otherwise it runs the
    ''' selection handler so the fields and conflict panel clear.
    ''' </summary>
    Private Sub RefreshAfterDelete()
        Try
            SetFormCaption()
            Me.lvCodes.Columns(3).Width = -2

            'Select the focused item if there is no selection yet
            If Me.lvCodes.Items.Count > 0 Then
                If Me.lvCodes.SelectedItems.Count = 0 Then
                    ' FocusedItem may be Nothing after its row was removed, so it is checked
                    ' before use.
                    If Me.lvCodes.FocusedItem IsNot Nothing Then
                        Me.lvCodes.FocusedItem.Selected = True
                    End If
                End If
            End If

            'Update the screen display (if necessary)
            If Me.lvCodes.SelectedItems.Count = 0 Then
                ' Selecting the focused item above already raises the handler, so it is called
                ' directly only when no selection exists.
                Me.lvCodes_SelectedIndexChanged(Me.lvCodes, New System.EventArgs)
            End If

        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

	''' <summary>
	''' Selects the first cboDevType item whose DevType matches and returns True. With no match the
	''' combo is set to no selection and False is returned, so a stale type is never left selected.
	''' </summary>
	Private Function SelectDeviceType(ByVal DevType As Integer) As Boolean
		Dim bResult As Boolean
		Dim I As Integer

		Try
			bResult = False

			If Me.cboDevType.Items.Count > 0 Then
				For I = 0 To (Me.cboDevType.Items.Count - 1)
					Dim arrCombo As dbDevType = CType(Me.cboDevType.Items(I), dbDevType)

					If arrCombo.DevType = DevType Then
						Me.cboDevType.SelectedIndex = I
						bResult = True
						Exit For
                    End If
                Next I
            End If

            'Set to the blank state when no match is found
            If Not bResult Then
                ' Index -1 makes VerifyData report a missing type if the user tries to save.
                Me.cboDevType.SelectedIndex = -1
            End If

            SelectDeviceType = bResult

        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            SelectDeviceType = bResult
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds cboDevType from DevTypes_GetAll, keeping only types usable in the phone book, in
    ''' the order received, and selects the first. Returns False when either database read fails; a
    ''' failed used-types read still fills the combo, just without hidden types.
    ''' </summary>
    Private Function SetAvailableDevTypes() As Boolean
        Dim Idx As Integer
        Dim bVisible As Boolean
        Dim DevType As Integer
        Dim ParentStyle As DeviceEnums.ParentStyles
        Dim bGoodData As Boolean
        Dim DevTypesWithNonDefaultVals As HashSet(Of Integer) = Nothing
        Dim DevTypes As List(Of dbDevType) = Nothing

        Try
            bGoodData = True

            Me.cboDevType.Items.Clear()

            If Not dbAccess.DevTypes_GetAll(DevTypes) Then
                bGoodData = False

            ElseIf DevTypes.Count > 0 Then
                'Get the list of devtypes with non-default values, IF NECESSARY
                'NOTE: This is not a bullet-proof way to determine visibility but
                '      it is just a short-term work-around (until full dev info is used)
                If Not dbAccess.StaticCache_GetUsedTypes(DevTypesWithNonDefaultVals) Then
                    ' A failed read leaves DevTypesWithNonDefaultVals as Nothing, which hides
                    ' every type that is not device-visible.
                    bGoodData = False
                End If

                'Add all devtypes that should be visible and selectable
                For Idx = 0 To (DevTypes.Count - 1)
                    ' Each type starts visible and is removed by the first rule below that
                    ' matches.
                    bVisible = True
                    DevType = DevTypes(Idx).DevType
                    ParentStyle = DevTypes(Idx).ParentStyle

                    ' A type is offered only if it is not excluded from the cache, and only if its
                    ' parent style is None or CacheByFeature.
                    If DEVINFO(DevType).ExcludeFromCache Then
                        'Exclude from static cache (artificial exclusion)
                        bVisible = False

                    ElseIf ((ParentStyle <> DeviceEnums.ParentStyles.None) And (ParentStyle <> DeviceEnums.ParentStyles.CacheByFeature)) Then
                        'Exclude anything except simple conventional (and child-box) devices
                        'NOTE: This may be too strict in the long run but at least
                        '      it keeps the invalid devtypes (and devnum RANGES) out
                        bVisible = False

                    ElseIf Not DEVINFO(DevType).DeviceVisible Then
                        ' A type hidden by DEVINFO stays selectable only if it is already used in
                        ' the phone book, so existing entries of that type can still be displayed
                        ' and edited. For example, a hidden type present in the used set is added;
                        ' one absent from it is not.
                        If DevTypesWithNonDefaultVals Is Nothing Then
                            'No hidden devices should be shown if there are none in the static cache table
                            bVisible = False

                        ElseIf Not DevTypesWithNonDefaultVals.Contains(DevType) Then
                            'Only non-visible devices detected in the static cache may be visible and selectable
                            bVisible = False

                        End If
                    End If

                    If bVisible Then
                        ' The whole dbDevType object is stored, so SelectedItem can be cast back
                        ' to read DevType.
                        Me.cboDevType.Items.Add(DevTypes(Idx))
                    End If
                Next Idx

                'Select the first item in the list (based on receipt order)
                If Me.cboDevType.Items.Count > 0 Then
                    ' Preselects the first type, so a new entry has a valid type without further
                    ' input.
                    Me.cboDevType.SelectedIndex = 0
                End If
            End If

            SetAvailableDevTypes = bGoodData

        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            SetAvailableDevTypes = False
        End Try
    End Function

	''' <summary>
	''' Shows or hides the conflict label, the conflict list and the Select button together and
	''' switches the form between its two measured heights; returns False only if this throws.
	''' </summary>
	Private Function SetConflictState(ByVal ConflictState As Boolean) As Boolean
		Dim bGoodData As Boolean
		Try
			If ConflictState Then
				Me.lblConflicts.ForeColor = FAIL_COLOR
                Me.lblConflicts.Visible = True
                Me.lvConflicts.Visible = True
                Me.cmdSelect.Visible = True
                Me.Height = Me.ConflictsHeight

            Else
                Me.lblConflicts.Visible = False
                Me.lvConflicts.Visible = False
                Me.cmdSelect.Visible = False
                Me.Height = Me.NormalHeight

            End If
            bGoodData = True
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            bGoodData = False
        End Try

		SetConflictState = bGoodData
	End Function

	''' <summary>
	''' Builds the caption from the current row count: 0 rows gives "Phone Book", 1 gives "Phone
	''' Book - ( 1 entry listed )" and 12 gives "Phone Book - ( 12 entries listed )".
	''' </summary>
	Private Sub SetFormCaption()
		Dim Caption As String = ""
		Dim lbCount As Integer

		Try
			Caption = "Phone Book"

			lbCount = Me.lvCodes.Items.Count
			If lbCount > 0 Then
				If lbCount = 1 Then
					Caption &= " - ( 1 entry listed )"
				Else
					Caption &= " - ( " & CStr(lbCount) & " entries listed )"
				End If
			End If

		Catch ex As System.Exception
			System.Diagnostics.Trace.WriteLine(ex.ToString)

		Finally
			' Set in Finally so that an exception still leaves at least the base caption.
			Me.Text = Caption

		End Try
    End Sub

    ''' <summary>
    ''' Checks the edit fields in order: code, IP, channel, type, uniqueness, then dial-code
    ''' conflicts. The first failure stops the later checks and is reported once. The trimmed code
    ''' and normalised IP are written back to the boxes. MsgShown is returned by reference so that
    ''' callers can skip their own generic error message.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean, ByVal CurrentCode As String) As Boolean
        Dim Prompt As String
        Dim DialCode As String = ""
        Dim CurCtl As System.Windows.Forms.Control = Nothing
        Dim IPAddr As String = ""
        Dim CheckChan As Integer
        Dim DevType As Integer
        Dim bGoodData As Boolean
        Dim CodeItem As dbCodeItem
        Dim CodeConflicts As List(Of dbCodeItem) = Nothing
        Dim IsNumericCode As Boolean

        Try
            Me.Cursor = Cursors.WaitCursor
            bGoodData = False
            MsgShown = False
            Prompt = ""

            DialCode = Trim(Me.txtDialCode.Text)
            ' Writing the trimmed code back means the caller later reads the same text that was
            ' validated here.
            Me.txtDialCode.Text = DialCode

            If Prompt = "" And MsgShown = False Then
                IsNumericCode = False
                ' Exactly CURRENT_CODE_LENGTH characters, all digits: with a length of 4, "0123"
                ' passes while "123" and "12a4" fail.
                If DialCode.Length = CURRENT_CODE_LENGTH Then
                    If AllDigits(DialCode) Then IsNumericCode = True
                End If

                If Not IsNumericCode Then
                    Prompt = "A " & CURRENT_CODE_LENGTH & " digit dial code is required for this entry."
                    CurCtl = Me.txtDialCode
                End If
            End If

            If Prompt = "" And MsgShown = False Then
                'Keep track of the actual IP address (original form)
                IPAddr = Trim(Me.txtIPAddr.Text)

                If ValidIPString(IPAddr) Then
                    'Return the value to the original form
                    IPAddr = FixIP(IPAddr)
                    Me.txtIPAddr.Text = IPAddr
                Else
                    'Invalid IP address
                    Prompt = "A valid IP Address is required for this phone book entry."
                    CurCtl = Me.txtIPAddr
                End If
            End If

            If Prompt = "" And MsgShown = False Then
                If Me.cboChannel.SelectedIndex < 0 Then
                    Prompt = "A valid channel must be selected for this phone book entry."
                    CurCtl = Me.cboChannel
                Else
                    ' Kept as the zero-based index, matching how channels are stored.
                    CheckChan = Me.cboChannel.SelectedIndex
                End If
            End If

            If Prompt = "" And MsgShown = False Then
                DevType = -1
                ' Without a selected item DevType stays -1 and fails the check below.
                If Me.cboDevType.SelectedIndex >= 0 Then DevType = CType(Me.cboDevType.SelectedItem, dbDevType).DevType
                If DevType < 0 Then
                    Prompt = "A valid type must be selected for this phone book entry."
                    CurCtl = Me.cboDevType
                End If
            End If

            If Prompt = "" And Not MsgShown Then
                'Check that the dial code is not already being used by another entry
                If DialCode <> CurrentCode Then
                    ' Runs only when the code differs from CurrentCode, so an unchanged code on
                    ' update does not collide with its own entry.
                    If dbAccess.StaticCache_Exists(DialCode) Then
                        Prompt = "A phone book entry for dial code '" & DialCode & "' already exists."
                        CurCtl = Me.txtDialCode
                    End If
                End If
            End If

            If Prompt = "" And MsgShown = False Then
                CodeItem = New dbCodeItem
                CodeItem.DialCode = DialCode
                CodeItem.CodeType = DeviceEnums.CodeTypes.StaticCacheCode
                CodeItem.CurrentCode = CurrentCode
                CodeItem.IPAddr = IPAddr
                CodeItem.ItemIndex = CheckChan
                CodeItem.DevType = DevType
                ' A failed lookup blocks saving, because without it the code's validity is
                ' unknown.
                If Not dbAccess.DialCodes_GetItemConflicts(CodeConflicts, CodeItem) Then
                    Prompt = "The validity of the entered dial code could not be determined."
                    CurCtl = Me.txtDialCode

                ElseIf CodeConflicts.Count > 0 Then
                    Dim frmCodeErr As New frmCodeErrors
                    frmCodeErr.ErrorType = frmCodeErrors.CodeErrorTypes.ConflictEntered
                    frmCodeErr.EnteredItem = CodeItem
                    frmCodeErr.InvalidCodes = CodeConflicts
                    frmCodeErr.ShowDialog()
                    ' If the user continues past the conflict dialog, the entry is accepted
                    ' despite the listed conflicts; otherwise MsgShown marks it as rejected with
                    ' the dialog as the message.
                    If Not frmCodeErr.AllowContinue Then
                        MsgShown = True
                        CurCtl = Me.txtDialCode
                    End If
                    frmCodeErr.Dispose()
                End If
            End If

            'All error checks passed, so set the results are good
            If Prompt = "" And MsgShown = False Then
                bGoodData = True
            Else
                ' Shows the prompt only if no dialog has already been shown; both paths then focus
                ' the offending control if it is enabled.
                If Not MsgShown Then
                    MsgShown = True
                    Me.Cursor = Cursors.Default
                    MsgBox(Prompt, MsgBoxStyle.Exclamation, "Invalid Data")
                End If

                If Not CurCtl Is Nothing Then
                    If CurCtl.Enabled Then CurCtl.Focus()
                End If
            End If

            VerifyData = bGoodData

        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
            ' An exception returns whatever bGoodData held, which is False unless every check had
            ' already passed.
            VerifyData = bGoodData

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function
End Class
