Imports System.Text.RegularExpressions
Imports Nortavio.Common
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports VoipShell


''' <summary>
''' Dialog for editing saved CSR subject entries and generating request files on the checked devices
''' in a background run. While m_Active is set, every user action is ignored.
''' </summary>
Friend Class frmCSR


#Region "Delegates"

	''' <summary>
	''' Delegates used to marshal calls back to the UI thread with Invoke or BeginInvoke, and to run
	''' generation asynchronously.
	''' </summary>
	Private Delegate Function FillEntriesListDelegate(ByVal IDToSelect As Integer) As Boolean

	''' <summary>
	''' GenerateAllFilesDelegate runs the whole job through BeginInvoke. GenerateDeviceFileDelgate
	''' runs one device per call.
	''' </summary>
	Private Delegate Function GenerateAllFilesDelegate(ByVal FilePath As String, ByVal AutoSave As Boolean, _
	  ByVal CSRInfo As dbCSRInfo, ByVal WorkItems As List(Of WorkItem)) As ResultData

	Private Delegate Function GenerateDeviceFileDelgate(ByVal FilePath As String, ByVal CSRInfo As dbCSRInfo, _
	  ByVal Item As WorkItem) As ResultData

	Private Delegate Sub UpdateItemStatusExtDelegate(ByVal lvItem As ListViewItem, ByVal StatusText As String, _
	  ByVal StatusColor As Color, ByVal RefreshImage As Boolean)

	Private Delegate Sub UpdateStatusBarMsgDelegate(ByVal MsgText As String, ByVal MsgColor As Color)

	Private Delegate Sub SetEnvironmentNormalDelegate()

#End Region


#Region "Private Constants"

	'Relative location for the CSR files
	Private Const BASE_PATH As String = "CSR_Files"

	'CertMgr image positions
	Private Const IMG_BLANK As Integer = 0
	''' <summary>
	''' These indexes follow the order of Images.Add in BuildImageList: blank first, certificate
	''' second.
	''' </summary>
	Private Const IMG_CERT As Integer = 1

	'File file field indexes
	Private Const ColTypeVal As Integer = 5
	''' <summary>
	''' ColTypeVal, ColVersion and ColPlatformTag are hidden subitem positions past the five visible
	''' columns. They must match the order of SubItems.Add in FillDeviceList: name 0, MAC 1, IP 2,
	''' type 3, status 4, type value 5, version 6, platform tag 7.
	''' </summary>
	Private Const ColVersion As Integer = 6
	Private Const ColPlatformTag As Integer = 7

	'ID for the New item
	Private Const NONE_ID As Integer = 0

#End Region


#Region "Private Member Variables"

	Private m_Active As Boolean = False 'Flag for active operation
	''' <summary>
	''' Set while code fills controls, so TextChanged, SelectedIndexChanged and the auto-save click
	''' handler do nothing.
	''' </summary>
	Private m_IgnoreClicks As Boolean 'Flag for ignoring user input
	Private m_DefaultPath As String = "" 'The default file path
	Private m_MainNeedsRefresh As Boolean 'Flag for refreshing parent form
	Private m_SecureNeedsRefresh As Boolean 'Flag for refreshing secure comm
	Private m_ListSorter As clsListViewSorter 'List view item sorting class
	''' <summary>
	''' Holds 12-character upper-case MACs that have a .csr file in the current location.
	''' </summary>
	Private m_FileMacSet As HashSet(Of String) 'File set containing available files
	Private ReadOnly m_FileMacLock As New Object 'Lock for the file set
	''' <summary>
	''' Kept in a field because GenerateAllComplete must call EndInvoke on the same delegate.
	''' </summary>
	Private m_Deleg As GenerateAllFilesDelegate = Nothing 'Delegate for async calls
	Private m_Token As System.Threading.CancellationTokenSource = Nothing 'Object for canceling jobs
	Private m_SecureTracker As clsSecureTracker = Nothing 'Object to track secure communication behaviors
	Private m_NetOps As dbNetOption 'Object containing network settings
	Private m_ShellOps As ShellOptions 'Object containing shell options
	Private m_LocalIP As Net.IPAddress = Net.IPAddress.Any 'Selected local IP address
	''' <summary>
	''' ID of the entry whose values are shown. NONE_ID means "New Request...".
	''' </summary>
	Private m_EntryID As Integer = NONE_ID 'The ID of the selected entry
	Private m_EntryChanged As Boolean = False 'Flag wether the entry was modified
	Private m_Scaler As New GuiScaler 'Object for scaling gui images

	'this variable stores the Calling Maine instances MAC Address, if populated Bulk options are disabled
	Private _SingleMac As String = ""
	''' <summary>
	''' Must be set before the form loads. Load reads it to hide All and None, filter the device
	''' list and check the single row.
	''' </summary>
	Public Property SingleMac As String
		Get
			Return _SingleMac
		End Get
		Set(ByVal Value As String)
			_SingleMac = Value
		End Set
	End Property

#End Region


#Region "Form Handlers"

	''' <summary>
	''' Runs during autoscaling. Button images and the image list are rebuilt for the new factor.
	''' </summary>
	Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
		Try
			'Do the default control scaling
			MyBase.ScaleControl(factor, specified)

			'Resize and realign the current controls
			m_Scaler.AdjustCurrentFactor(factor)
			SetupButtonImages()
			GuiScaler.ScaleListViewColumns(lv1, factor)
			BuildImageList()

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Order matters. The path field must be set before BuildFileMacSet reads it. The sorter,
	''' tracker and file set must exist before FillDeviceList uses them. m_IgnoreClicks keeps the
	''' programmatic fills from marking the entry changed or writing the registry.
	''' </summary>
	Private Sub frmCSR_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			m_IgnoreClicks = True
			m_MainNeedsRefresh = False
			Me.Cursor = Cursors.WaitCursor
			Icon = My.Resources.CertificateIcon

			'Create list sorter object
			m_ListSorter = New clsListViewSorter
			m_ListSorter.ColumnForSort = chName.Index

			'Initiate the cancel token
			InitCancelToken(m_Token)

			'Load shell options
			m_ShellOps = GetVoipShellOptions()

			'Initialize the secure tracker
			m_SecureTracker = New clsSecureTracker(USE_SECURE_COMM, Me)

			'Setup gui items
			SetupForSingle()
			InitializeControls()
			InitializePathField()

			'Fill the app list
			BuildFileMacSet(txtLocation.Text)
			FillDeviceList()
			FillEntriesList(NONE_ID)
			ClearStatusBarMsg()

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		Finally
			' Enables Generate, All and None only when the device list has rows.
			SetEnvironmentNormal()
			m_IgnoreClicks = False
		End Try
	End Sub

	''' <summary>
	''' Closing is refused while a run is active. The worker still updates controls and uses m_Token
	''' and m_SecureTracker, which FormClosed disposes.
	''' </summary>
	Private Sub frmCSR_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		Try
			If m_Active Then
				e.Cancel = True
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Token and tracker are released only after closing, which is refused while a run is active.
	''' </summary>
	Private Sub frmCSR_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
		Try
			'Destroy cancel token
			If (m_Token IsNot Nothing) Then
				m_Token.Dispose()
				m_Token = Nothing
			End If

			'Destroy the secure tracker
			If (m_SecureTracker IsNot Nothing) Then
				m_SecureTracker.Dispose()
				m_SecureTracker = Nothing
			End If

			'Refresh the main form if needed
			If m_MainNeedsRefresh Then
				Me.Cursor = Cursors.WaitCursor
				frmMaine.DefInstance.RefreshDisplay(False, False, False, True)
				Me.Cursor = Cursors.Default
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

#End Region


#Region "Control Handlers"

	Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
		Try
			If Not m_Active Then
				Me.Close()
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Only signals cancellation. Running items notice it at their next check, and
	''' GenerateAllComplete restores the controls.
	''' </summary>
	Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
		Try
			m_Token.Cancel()
			cmdCancel.Enabled = False
			UpdateStatusBarMsg("Please wait while CSR generation is canceled...", WAIT_COLOR)

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click
		Try
			If Not m_Active Then
				If (lv1.CheckedItems.Count <> lv1.Items.Count) Then
					Try
						lv1.BeginUpdate()

						'loop through the items and mark them Checked
						For Each DeviceItem As ListViewItem In lv1.Items
							If Not DeviceItem.Checked Then
								DeviceItem.Checked = True
							End If
						Next

					Catch ex As Exception
						Trace.WriteLine(ex.ToString)
					Finally
						lv1.EndUpdate()
					End Try
				End If
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click
		Try
			If Not m_Active Then
				If (lv1.CheckedItems.Count > 0) Then
					Try
						lv1.BeginUpdate()

						'loop through the items and mark them Unchecked
						For Each DeviceItem As ListViewItem In lv1.Items
							If DeviceItem.Checked Then
								DeviceItem.Checked = False
							End If
						Next

					Catch ex As Exception
						Trace.WriteLine(ex.ToString)
					Finally
						lv1.EndUpdate()
					End Try
				End If
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Always stores the fields as a new record, even when an existing entry is selected. HasMsg
	''' True means a message box was already shown, so the status bar stays quiet.
	''' </summary>
	Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
		Dim Success As Boolean
		Dim ID As Integer
		Dim HasMsg As Boolean
		Dim DataRec As dbCSRInfo = Nothing

		If Not m_Active Then
			Try
				Success = True
				Me.Cursor = Cursors.WaitCursor
				ClearStatusBarMsg()
				ID = GetSelectedEntryID()

				'Verify the entered data.  If this step fails then the settings were not added
				If Not VerifyData(HasMsg, DataRec) Then
					Success = False
					GoTo CleanUp
				End If

				'Get the next valid item ID
				Me.Cursor = Cursors.WaitCursor
				DataRec.CSRID = dbAccess.CSRInfo_GetNextID(ID)
				If DataRec.CSRID = NONE_ID Then
					Success = False
					HasMsg = True
					MsgBox("Failed to obtain a valid record ID.", MsgBoxStyle.Exclamation, "Data Error")
					GoTo CleanUp
				End If

				'Update the file with the new setting
				If Not dbAccess.CSRInfo_AddEdit(DataRec) Then
					Success = False
					GoTo CleanUp
				End If

				'Reload and adjust the entries list
				m_MainNeedsRefresh = True
				FillEntriesList(DataRec.CSRID)

				'Focus on the entries
				lbEntries.Focus()

				Exit Try
CleanUp:
				' Return still runs the Finally block, which posts the failure status.
				Return

			Catch ex As Exception
				Trace.WriteLine(ex.ToString)

			Finally
				Me.Cursor = Cursors.Default
				If Success Then
					UpdateStatusBarMsg("The settings have been added.", GOOD_COLOR)
				ElseIf Not HasMsg Then
					UpdateStatusBarMsg("The settings could not be added.", FAIL_COLOR)
				End If
			End Try
		End If
	End Sub

	Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
		Try
			If Not m_Active Then
				ClearStatusBarMsg()

				'Prepare the dialog
				FBD1.Description = "Select a storage location for generated CSR files:"
				Dim FilePath As String = Trim(txtLocation.Text)
				Dim OrigPath As String = FilePath

				If System.IO.Directory.Exists(FilePath) Then
					FBD1.SelectedPath = FilePath
				Else
					FBD1.SelectedPath = String.Empty

					'If missing then make sure the user's profile path exists
					If Not String.IsNullOrWhiteSpace(m_DefaultPath) Then
						If StrComp(FilePath, m_DefaultPath, CompareMethod.Text) = 0 Then
							If FileControl.EnsurePathExists(FilePath) Then
								FBD1.SelectedPath = FilePath
							End If
						End If
					End If
				End If

				'Show the dialog to the user
				If FBD1.ShowDialog() = Windows.Forms.DialogResult.OK Then
					'Process the user selection
					FilePath = FBD1.SelectedPath
					If Not String.IsNullOrWhiteSpace(FilePath) Then
						' The trailing backslash keeps the stored path in the same form as
						' m_DefaultPath.
						If Not FilePath.EndsWith("\") Then
							FilePath = FilePath & "\"
						End If
						SetLocationPath(FilePath)
						SaveStringToReg(REG_KEY_CSR_PATH, FilePath)
						' The file set is rebuilt only when the folder actually changed, ignoring
						' case.
						If StrComp(OrigPath, FilePath, CompareMethod.Text) <> 0 Then
							Try
								Me.Cursor = Cursors.WaitCursor
								BuildFileMacSet(FilePath)
								RefreshDeviceImages()

							Catch ex As Exception
								Trace.WriteLine(ex.ToString)
							Finally
								Me.Cursor = Cursors.Default
							End Try
						End If
					End If
				End If
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
		If Not m_Active Then
			Try
				Me.Cursor = Cursors.WaitCursor
				ClearStatusBarMsg()
				Dim Index As Integer = lbEntries.SelectedIndex
				' Index 0 is the "New Request..." placeholder with NONE_ID. The ID check below
				' keeps it from being deleted.
				If (Index < 0) Then
					GoTo CleanUp
				End If

				Dim ID As Integer = DirectCast(lbEntries.Items(Index), clsItemForList).ItemVal
				If ID = NONE_ID Then
					GoTo CleanUp
				End If

				If MsgBox("Delete the selected CSR settings?", MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Delete Settings") <> MsgBoxResult.Yes Then
					GoTo CleanUp
				End If

				'Delete the entry
				Me.Cursor = Cursors.WaitCursor
				If Not dbAccess.CSRInfo_Delete(ID) Then
					UpdateStatusBarMsg("The settings could not be deleted.", FAIL_COLOR)
					GoTo CleanUp
				End If

				'Remove the selected entry
				m_MainNeedsRefresh = True
				lbEntries.Items.RemoveAt(Index)
				SetupDeleteAll()
				' Selects the entry that moved into the removed slot, or the last one. The
				' selection change reloads the fields.
				If (lbEntries.Items.Count > 0) Then
					If Index < lbEntries.Items.Count Then
						lbEntries.SelectedIndex = Index
					Else
						lbEntries.SelectedIndex = lbEntries.Items.Count - 1
					End If
				End If
				lbEntries.Focus()
				Exit Try
CleanUp:
				Exit Try
			Catch ex As Exception
				Trace.WriteLine(ex.ToString)
			Finally
				Me.Cursor = Cursors.Default
			End Try
		End If
	End Sub

	Private Sub cmdDeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteAll.Click
		' More than one item means at least one saved entry besides the placeholder.
		' DefaultButton2 makes No the default answer.
		If Not m_Active And (lbEntries.Items.Count > 1) Then
			Try
				ClearStatusBarMsg()
				If MsgBox("All saved settings will be deleted.  Do you want to continue?", MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.Question, "Delete All Settings") <> MsgBoxResult.Yes Then
					GoTo CleanUp
				End If

				'Remove all entries
				Me.Cursor = Cursors.WaitCursor
				If dbAccess.CSRInfo_DeleteAll() Then
					m_MainNeedsRefresh = True
					FillEntriesList(NONE_ID)
					lbEntries.Focus()
				Else
					UpdateStatusBarMsg("The settings could not be deleted.", FAIL_COLOR)
				End If
				Exit Try
CleanUp:
				Exit Try
			Catch ex As Exception
				Trace.WriteLine(ex.ToString)
			Finally
				Me.Cursor = Cursors.Default
			End Try
		End If
	End Sub

	Private Sub cmdOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOpen.Click
		Dim FilePath As String
		Dim Exists As Boolean

		Try
			If Not m_Active Then
				ClearStatusBarMsg()
				FilePath = Trim(txtLocation.Text)

				'Confirm that the path exists
				If System.IO.Directory.Exists(FilePath) Then
					Exists = True
				ElseIf MsgBox("The CSR Storage Location does not exist.  Do you want to create it now?", MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Create Folder") = MsgBoxResult.Yes Then
					If FileControl.EnsurePathExists(FilePath) Then
						Exists = True
					Else
						MsgBox("The folder could not be created.", MsgBoxStyle.Exclamation, "File System Error")
					End If
				End If

				'Open the specified folder
				If Exists Then
					Dim p As New System.Diagnostics.Process()
					p.StartInfo.FileName = "explorer.exe"
					p.StartInfo.Arguments = FilePath
					p.Start()
				End If
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
		Dim Success As Boolean
		Dim HasMsg As Boolean
		Dim ID As Integer
		Dim Item As clsItemForList
		Dim DataRec As dbCSRInfo = Nothing

		If Not m_Active Then
			Try
				Success = True
				Me.Cursor = Cursors.WaitCursor
				ClearStatusBarMsg()

				'Make sure a valid entry is selected for update
				If lbEntries.SelectedItem Is Nothing Then
					Item = Nothing
					ID = NONE_ID
				Else
					Item = DirectCast(lbEntries.SelectedItem, clsItemForList)
					ID = Item.ItemVal
				End If

				If (ID = NONE_ID) Or (Item Is Nothing) Then
					Success = False
					HasMsg = True
					MsgBox("A valid set of settings must be selected.", MsgBoxStyle.Exclamation, "Invalid Item")
					GoTo CleanUp
				End If

				'Verify the entered data.  If this step fails then the settings were not added
				If Not VerifyData(HasMsg, DataRec) Then
					Success = False
					GoTo CleanUp
				End If

				'Update the file with the new setting
				Me.Cursor = Cursors.WaitCursor
				DataRec.CSRID = ID
				If Not dbAccess.CSRInfo_AddEdit(DataRec) Then
					Success = False
					GoTo CleanUp
				End If

				'Reload and adjust the entries list
				m_MainNeedsRefresh = True
				' The list shows the common name, so it is reloaded only when that text changed.
				If StrComp(DataRec.CommonName, Item.ItemDesc) <> 0 Then
					FillEntriesList(DataRec.CSRID)
				End If

				SetEntryChanged(False)
				lbEntries.Focus()
				Exit Try
CleanUp:
				Exit Try
			Catch ex As Exception
				Trace.WriteLine(ex.ToString)
			Finally
				Me.Cursor = Cursors.Default
				If Success Then
					UpdateStatusBarMsg("The settings have been updated.", GOOD_COLOR)
				ElseIf Not HasMsg Then
					UpdateStatusBarMsg("The settings could not be updated.", FAIL_COLOR)
				End If
			End Try
		End If
	End Sub

	Private Sub cmdGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGenerate.Click
		Dim Result As IAsyncResult = Nothing
		Dim Success As Boolean
		Dim HasMsg As Boolean
		Dim UpdateDB As Boolean
		Dim Msg As String
		Dim FilePath As String
		Dim ID As Integer
		Dim VerObj As Version
		Dim Item As WorkItem
		Dim Subitem As ListViewItem
		Dim WorkItemList As List(Of WorkItem)
		Dim OldInfo As dbCSRInfo = Nothing
		Dim NewInfo As dbCSRInfo = Nothing

		Try
			If Not m_Active Then
				Success = True
				HasMsg = False
				ClearStatusBarMsg()
				WorkItemList = New List(Of WorkItem)

				'Build the list of items to process
				FilePath = Trim(txtLocation.Text)
				ID = GetSelectedEntryID()

				'Make sure the path is valid
				If Success Then
					If String.IsNullOrWhiteSpace(FilePath) Then
						Success = False
						HasMsg = True
						MsgBox("A valid CSR Storage Location must be selected.", MsgBoxStyle.Exclamation, "Invalid File Path")
					End If
				End If

				'Verify the current settings
				If Success Then
					If VerifyData(HasMsg, NewInfo) Then
						NewInfo.CSRID = ID
					Else
						Success = False
						If Not HasMsg Then
							HasMsg = True
							MsgBox("Unable to validate the entered settings.", MsgBoxStyle.Exclamation, "Data Error")
						End If
					End If
				End If

				'Build the work list
				If Success Then
					For Each Subitem In lv1.Items
						If Subitem.Checked Then
							VerObj = Nothing
							' Status is cleared for every checked row, including rows left out.
							UpdateItemStatus(Subitem, "", WORK_COLOR)

							'Get the version object
							If Version.TryParse(Subitem.SubItems(ColVersion).Text, VerObj) Then
								Item = New WorkItem
								Item.IAsync = Nothing
								Item.lvItem = Subitem
								Item.VersObj = VerObj
								Item.MacNum = Subitem.Name
								Item.IPAddr = Subitem.SubItems(chAddr.Index).Text
								' This text was written with CStr(DevType) in FillDeviceList, so
								' it converts back.
								Item.DevType = CInt(Subitem.SubItems(ColTypeVal).Text)
								Item.PlatformTag = Subitem.SubItems(ColPlatformTag).Text
								Item.BoxName = Subitem.SubItems(chName.Index).Text
								WorkItemList.Add(Item)
							End If
						End If
					Next
					If (WorkItemList.Count = 0) Then
						Success = False
						HasMsg = True
						MsgBox("No devices have been selected for CSR generation.", MsgBoxStyle.Exclamation, "Devices Required")
					End If
				End If

				'Determine if the record should be saved
				If Success AndAlso chkAutoSave.Checked And m_EntryChanged Then
					If ID = NONE_ID Then
						UpdateDB = True
					ElseIf dbAccess.CSRInfo_GetItem(ID, OldInfo) Then
						If Not NewInfo.Equals(OldInfo) Then
							UpdateDB = True
						End If
					End If
				End If

				'Confirm that the generation should take place
				If Success Then
					Msg = "CSR files will be generated for the selected devices.  Do you want to continue?"
					If MsgBox(Msg, MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Generate Files") = MsgBoxResult.Yes Then
						'Start an asynchronous call and wait for it to be completed
						Try
							' m_Active is set before the worker starts, so every handler already
							' rejects input while it runs.
							SetEnvironmentActive()
							m_Deleg = New GenerateAllFilesDelegate(AddressOf GenerateAllFiles)
							' GenerateAllComplete runs on a worker thread, not the UI thread.
							Result = m_Deleg.BeginInvoke(FilePath, UpdateDB, NewInfo, WorkItemList, AddressOf GenerateAllComplete, Nothing)

						Catch ex As Exception
							Success = False
							Trace.WriteLine(ex.ToString)
						End Try

						' If BeginInvoke threw, no completion callback will run, so the controls
						' are restored here.
						If Result Is Nothing Then
							UpdateStatusBarMsg("Generation Failed:  Initialization Error", FAIL_COLOR)

							SetEnvironmentNormal()
						End If
					End If
				End If
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub chkAutoSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoSave.Click
		Try
			If Not m_IgnoreClicks Then
				SaveBoolToReg(REG_KEY_AUTO_SAVE_CSR, chkAutoSave.Checked)
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

#End Region


#Region "Object Handlers"

	Private Sub Field_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
	 txtCommonName.GotFocus, txtOrgName.GotFocus, txtOrgUnit.GotFocus, txtCity.GotFocus, txtState.GotFocus, _
	 txtCountry.GotFocus, txtDescription.GotFocus, txtSubAltNames.GotFocus
		Try
			If Not m_Active Then
				If Not String.IsNullOrWhiteSpace(StatusLabelMsg.Text) Then
					ClearStatusBarMsg()
				End If
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub Field_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
	 txtCommonName.TextChanged, txtOrgName.TextChanged, txtOrgUnit.TextChanged, txtCity.TextChanged, txtState.TextChanged, _
	 txtCountry.TextChanged, txtDescription.TextChanged, txtSubAltNames.TextChanged
		Try
			If Not m_Active And Not m_IgnoreClicks Then
				SetEntryChanged(True)
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub lbEntries_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lbEntries.KeyDown
		Try
			If Not m_Active Then
				If e.KeyCode = Keys.Delete Then
					cmdDelete_Click(sender, New EventArgs)
				End If
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' The fields reload only on a real ID change, so reselecting the same entry keeps unsaved
	''' edits.
	''' </summary>
	Private Sub lbEntries_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbEntries.SelectedIndexChanged
		Try
			If Not m_IgnoreClicks Then
				Dim NewEntryID As Integer = GetSelectedEntryID()
				If (NewEntryID <> m_EntryID) Then
					SetupAllForEntry(NewEntryID)
				End If
				ClearStatusBarMsg()
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub lv1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lv1.ColumnClick
		Try
			If Not m_Active Then
				' The IP column uses the sort mode for the sequence value that FillDeviceList
				' stores in the subitem Tag.
				If (e.Column = chAddr.Index) Then
					'sort by IP sequence
					m_ListSorter.SortOnColumnClick(lv1, e.Column, False, True)

				Else
					'standard sort
					m_ListSorter.SortOnColumnClick(lv1, e.Column)
				End If
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' The first branch freezes check states while a run is active.
	''' </summary>
	Private Sub lv1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lv1.ItemCheck
		Try
			If m_Active Then
				e.NewValue = e.CurrentValue
			Else
				If Not String.IsNullOrWhiteSpace(SingleMac) Then
					e.NewValue = CType(-1, CheckState)
				End If
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' The tooltip shows the full path when the read-only box is too narrow for it.
	''' </summary>
	Private Sub txtLocation_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLocation.MouseEnter
		Try
			If Not String.IsNullOrWhiteSpace(txtLocation.Text) Then
				ToolTip1.Show(txtLocation.Text, txtLocation)
			End If
		Catch ex As Exception
			'ignore errors
		End Try
	End Sub

	Private Sub txtLocation_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLocation.MouseLeave
		Try
			ToolTip1.Hide(txtLocation)
		Catch ex As Exception
			'ignore errors
		End Try
	End Sub

#End Region


#Region "Public Subs and Functions"

	''' <summary>
	''' Add a MAC file string to the set
	''' </summary>
	''' <param name="MacNum">A string containing the MAC address</param>
	''' <returns>True if successful</returns>
	Private Function AddToFileMacSet(ByVal MacNum As String) As Boolean
		Dim FileMac As String
		Dim RetVal As Boolean

		Try
			SyncLock m_FileMacLock
				If (m_FileMacSet Is Nothing) Then
					m_FileMacSet = New HashSet(Of String)
				End If

				' Returns True only when the MAC normalizes and was not already in the set.
				FileMac = CSR_Support.BuildFileMac(MacNum)
				If Not String.IsNullOrWhiteSpace(FileMac) Then
					RetVal = m_FileMacSet.Add(FileMac)
				End If
			End SyncLock

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' Determine if all of the items returned True (success)
	''' </summary>
	''' <param name="WorkItems">A List of WorkItems to examine</param>
	''' <returns>True if successful</returns>
	Private Function AllItemsSuccessful(ByVal WorkItems As List(Of WorkItem)) As Boolean
		Dim RetVal As Boolean

		Try
			RetVal = True
			' An empty or missing list counts as all successful.
			If WorkItems IsNot Nothing AndAlso WorkItems.Count > 0 Then
				For Each Work As WorkItem In WorkItems
					If Not Work.ItemResult Then
						RetVal = False
						Exit For
					End If
				Next
			End If

		Catch ex As Exception
			RetVal = False
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' Creates a new set of files
	''' </summary>
	''' <param name="FilePath">A string containing the path to search</param>
	''' <returns>True if successful</returns>
	Private Function BuildFileMacSet(ByVal FilePath As String) As Boolean
		Dim MacKey As String
		Dim SearchFilter As String
		Dim FullName As String
		Dim FileName As String
		Dim FileExt As String
		Dim ValidFiles As IEnumerable(Of String)
		Dim FileMac As String
		Dim HasSingle As Boolean
		Dim RetVal As Boolean

		Try
			RetVal = True

			If (m_FileMacSet Is Nothing) Then
				m_FileMacSet = New HashSet(Of String)
			Else
				' The set is emptied first, so a missing or blank folder leaves every device with
				' the blank image.
				m_FileMacSet.Clear()
			End If

			If String.IsNullOrWhiteSpace(FilePath) OrElse Not System.IO.Directory.Exists(FilePath) Then
				GoTo CleanUp
			End If

			If String.IsNullOrWhiteSpace(SingleMac) Then
				MacKey = String.Empty
			Else
				MacKey = CSR_Support.BuildFileMac(SingleMac)
			End If

			If String.IsNullOrWhiteSpace(MacKey) Then
				' With no single MAC, the filter is twelve "?" wildcards, giving
				' "????????????_*.csr". ExtractFileMac still checks the exact layout of every
				' returned name.
				MacKey = New String("?"c, CSR_Support.FILE_MAC_SIZE)
				SearchFilter = String.Format("{0}_*.csr", MacKey)
			Else
				HasSingle = True
				SearchFilter = String.Format("{0}_*.csr", MacKey)
			End If

			'Obtain the list of CSR files
			ValidFiles = IO.Directory.EnumerateFiles(FilePath, SearchFilter, IO.SearchOption.TopDirectoryOnly)

			For Each FullName In ValidFiles
				FileName = System.IO.Path.GetFileName(FullName)
				FileExt = System.IO.Path.GetExtension(FullName)

				If Not String.IsNullOrWhiteSpace(FileName) And Not String.IsNullOrWhiteSpace(FileExt) Then
					' The wildcard search can also return longer extensions that start with .csr,
					' so the extension is compared again.
					If String.Compare(FileExt, ".csr", True) = 0 Then
						FileMac = CSR_Support.ExtractFileMac(FileName)
						If Not String.IsNullOrWhiteSpace(FileMac) Then
							m_FileMacSet.Add(FileMac)
							If HasSingle Then
								If FileMac = MacKey Then
									' In single mode only the presence of that one MAC matters, so
									' the search stops at its first file.
									Exit For
								End If
							End If
						End If
					End If
				End If
			Next

CleanUp:
			Exit Try
		Catch ex As Exception
			RetVal = False
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' Builds the device image list by adding both small and large images then scaling them
	''' </summary>
	''' <returns>True if successful</returns>
	Private Function BuildImageList() As Boolean
		Dim ListSmall As ImageList = Nothing
		Dim ListScaled As ImageList = Nothing
		Dim RetVal As Boolean

		Try
			RetVal = True
			ListSmall = New ImageList
			ListSmall.ColorDepth = ColorDepth.Depth32Bit
			ListSmall.TransparentColor = Color.Transparent
			If (m_Scaler.UseLargeImages) Then
				ListSmall.ImageSize = New Size(32, 32)
				ListSmall.Images.Add(My.Resources.BlankIconLarge)
				ListSmall.Images.Add(My.Resources.CertificateLarge)
			Else
				ListSmall.ImageSize = New Size(16, 16)
				ListSmall.Images.Add(My.Resources.BlankIconSmall)
				ListSmall.Images.Add(My.Resources.CertificateSmall)
			End If

			'Scale the image set
			ListScaled = m_Scaler.ScaleImageListByCurrent(ListSmall, True, True)

		Catch ex As Exception
			RetVal = False
			Trace.WriteLine(ex.ToString)
		Finally
			' Assigned even on failure, so the list view may end up with no image list.
			lv1.SmallImageList = ListScaled
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' Clear the status bar progress or error message
	''' </summary>
	Private Sub ClearStatusBarMsg()
		UpdateStatusBarMsg(String.Empty, WORK_COLOR)
	End Sub

	''' <summary>
	''' Handles the filling of the device list
	''' </summary>
	''' <returns>True if successful</returns>
	Private Function FillDeviceList() As Boolean
		' A device is listed only if it is verified, not replaced, not a sample, in a state that
		' allows certificate management, has a defined address, and supports both DevCert_Main and
		' DevCert_CSR. Each listed device is registered with the secure tracker.
		Dim MacNum As String
		Dim IPAddr As String
		Dim DevType As Integer
		Dim Version As Version
		Dim TypeDesc As String = ""
		Dim HasSingle As Boolean
		Dim IncludeDevice As Boolean
		Dim RetVal As Boolean
		Dim SelectedMac As String = ""
		Dim myHash As HashSet(Of String)
		Dim item As ListViewItem
		Dim myCondition As BoxConditions
		Dim DevRec As dbBox = Nothing
		Dim BoxList As List(Of dbBox) = Nothing
		Dim FeatureDict As Dictionary(Of String, FeatureSet) = Nothing
		Dim DevDict As Dictionary(Of Integer, dbDevType) = Nothing
		Dim AllOps As List(Of DeviceEnums.FeatureTypes)
		Dim MyFeat As FeatureSet

		Try
			RetVal = True

			lv1.BeginUpdate()
			lv1.Items.Clear()
			lv1.ShowItemToolTips = True
			' The sorter is detached while rows are added and applied once by SortListView at the
			' end.
			lv1.ListViewItemSorter = Nothing
			m_SecureTracker.ClearItems()

			'Make sure there is an image list
			If (lv1.SmallImageList Is Nothing) Then
				If Not BuildImageList() Then
					RetVal = False
				End If
			End If

			'get the list of verified, non-sample devices
			myCondition = New BoxConditions
			myCondition.ExcludeSample = True
			myCondition.VerifiedOnly = True
			myCondition.DevCondition = DeviceEnums.DevConditionTypes.AnyDevice
			myCondition.StateCondition = DeviceEnums.StateConditionTypes.StateForCertManage
			If Not String.IsNullOrWhiteSpace(SingleMac) Then
				HasSingle = True
				SelectedMac = SingleMac
				myCondition.SelectedMacs = New HashSet(Of String)
				myCondition.SelectedMacs.Add(SelectedMac)
			End If
			If Not dbAccess.Boxes_GetAll(BoxList, myCondition) Then
				RetVal = False

			ElseIf BoxList.Count > 0 Then
				dbAccess.DevTypes_GetAll(DevDict)

				'get the feature sets
				AllOps = New List(Of DeviceEnums.FeatureTypes)
				AllOps.Add(DeviceEnums.FeatureTypes.DevCert_CSR)
				AllOps.Add(DeviceEnums.FeatureTypes.DevCert_Main)
				myHash = New HashSet(Of String)
				For Each DevRec In BoxList
					myHash.Add(DevRec.MacNum)
				Next
				If Not dbAccess.Features_GetMultiSet(FeatureDict, AllOps, myHash, False) Then
					RetVal = False
				End If

				For Each DevRec In BoxList
					IncludeDevice = False
					TypeDesc = ""
					MyFeat = Nothing

					DevType = DevRec.DevType
					MacNum = DevRec.MacNum
					IPAddr = DevRec.IPAddr
					Version = DevRec.GetVersion()

					'get the feature set
					If FeatureDict IsNot Nothing AndAlso FeatureDict.ContainsKey(MacNum) Then MyFeat = FeatureDict.Item(MacNum)

					'determine if the device can be accessed
					If (DevRec.WasVerified And Not DevRec.WasReplaced) AndAlso Not DeviceInfo.IsSampleDevice(MacNum) AndAlso _
					  DeviceInfo.StateAllowsCertManage(DevRec.ScanState) AndAlso DeviceSupport.IsDefinedAddress(IPAddr) AndAlso _
					  DEVINFO(DevType).DevCert_Main.HasFeature(MyFeat, Version) AndAlso DEVINFO(DevType).DevCert_CSR.HasFeature(MyFeat, Version) Then
						If Not HasSingle Then
							IncludeDevice = True
						ElseIf MacNum = SelectedMac Then
							IncludeDevice = True
						End If
					End If

					If IncludeDevice Then
						'Add the device to the secure tracker
						m_SecureTracker.AddItem(DevRec, True)

						'get the type description
						If DevDict IsNot Nothing AndAlso DevDict.ContainsKey(DevType) Then
							TypeDesc = DevDict.Item(DevType).Description
							TypeDesc = DEVINFO.BuildDevTypeDesc(TypeDesc, DevType, DevRec.OneWayFlag)
						End If

						'Create the list item
						item = New ListViewItem(DevRec.ToString)
						' The row Name holds the MAC. RefreshDeviceImages, UpdateItemStatusExt and
						' the work items read it back from here.
						item.Name = MacNum
						item.ImageIndex = GetItemImage(MacNum)
						' Needed so the status subitem can show its own ForeColor instead of the
						' row style.
						item.UseItemStyleForSubItems = False

						item.SubItems.Add(MacNum)
						item.SubItems.Add(IPAddr)
						item.SubItems(chAddr.Index).Tag = DeviceSupport.BuildIPSeq(IPAddr)
						item.SubItems.Add(TypeDesc)
						' Empty placeholder for the status column. It keeps the hidden values at
						' positions 5, 6 and 7.
						item.SubItems.Add(String.Empty)
						item.SubItems.Add(CStr(DevType))
						item.SubItems.Add(Version.ToString)
						item.SubItems.Add(DevRec.PlatformTag)

						If HasSingle AndAlso (MacNum = SelectedMac) Then
							item.Checked = True
						End If
						lv1.Items.Add(item)
					End If
				Next
			End If

			' A width of -2 autosizes the column. As the last column it takes the remaining width.
			lv1.Columns(chStatus.Index).Width = -2
			m_ListSorter.SortListView(lv1)

		Catch ex As Exception
			RetVal = False
			Trace.WriteLine(ex.ToString)
		Finally
			lv1.EndUpdate()
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' Handles loading the list of device entries and selecting the correct ID
	''' </summary>
	''' <param name="IDToSelect">An Integer containing the entry ID to select</param>
	''' <returns>True if successful</returns>
	Private Function FillEntriesList(ByVal IDToSelect As Integer) As Boolean
		Dim SelectID As Integer
		Dim Index As Integer
		Dim RetVal As Boolean
		Dim OldState As Boolean
		Dim NewItem As dbCSRInfo
		Dim AllItems As List(Of dbCSRInfo) = Nothing
		Dim SelectIndex As Integer

		Try
			RetVal = True
			' Invoke is synchronous, so the worker thread gets the real result.
			If Me.InvokeRequired Then
				If Not CBool(Me.Invoke(New FillEntriesListDelegate(AddressOf FillEntriesList), New Object() {IDToSelect})) Then
					RetVal = False
				End If
			Else
				Try
					'Suspend the click handlers
					OldState = m_IgnoreClicks
					m_IgnoreClicks = True
					' A negative ID keeps the current selection. An ID that is not found leaves
					' SelectIndex at 0, the placeholder.
					If (IDToSelect < 0) Then
						SelectID = GetSelectedEntryID()
					Else
						SelectID = IDToSelect
					End If
					lbEntries.BeginUpdate()

					'Build the list of items
					lbEntries.Items.Clear()
					' The placeholder at index 0 is assumed by Delete, Delete All and
					' SetupDeleteAll.
					lbEntries.Items.Add(New clsItemForList(NONE_ID, "New Request..."))
					If Not dbAccess.CSRInfo_GetAll(AllItems) Then
						RetVal = False
						GoTo CleanUp
					End If

					'Add all items to the list
					For Each NewItem In AllItems
						Index = lbEntries.Items.Add(New clsItemForList(NewItem.CSRID, NewItem.CommonName))
						If NewItem.CSRID = SelectID Then SelectIndex = Index
					Next

CleanUp:
					Exit Try
				Catch ex As Exception
					RetVal = False
					Trace.WriteLine(ex.ToString)
				Finally
					lbEntries.EndUpdate()
					SetupDeleteAll()

					'Reset the current selected index
					SelectEntryByIndex(SelectIndex)
					SelectID = GetSelectedEntryID()
					' Called directly because m_IgnoreClicks suppresses the SelectedIndexChanged
					' handler here.
					SetupAllForEntry(SelectID)
					m_IgnoreClicks = OldState
				End Try
			End If

		Catch ex As Exception
			RetVal = False
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' Handles the generation of all CSR files
	''' </summary>
	''' <param name="FilePath">A String containing the storage location of the CSR files</param>
	''' <param name="AutoSave">A Boolean containing True if the information should be saved</param>
	''' <param name="CSRInfo">A Class containing the certificate information</param>
	''' <param name="WorkItems">A List of WorkItems to process</param>
	''' <returns>A ResultData object containing the outcome of the operation</returns>
	Private Function GenerateAllFiles(ByVal FilePath As String, ByVal AutoSave As Boolean, _
	  ByVal CSRInfo As dbCSRInfo, ByVal WorkItems As List(Of WorkItem)) As ResultData
		' Runs on a worker thread started by BeginInvoke. All control updates go through the
		' Invoke-based helpers. The result is read by GenerateAllComplete.
		Dim Success As Boolean
		Dim AnySuccess As Boolean
		Dim Finished As Boolean
		Dim ResultProc As Boolean
		Dim PromptedUnsecure As Boolean
		Dim TriedPasswd As Boolean
		Dim TryCount As Integer
		Dim MacNum As String
		Dim OldCount As Integer
		Dim TimeStamp As Date
		Dim AsyncItem As IAsyncResult
		Dim Work As WorkItem
		Dim Generator As GenerateDeviceFileDelgate
		Dim RunningItems As List(Of WorkItem)
		Dim SkipItems As HashSet(Of String)
		Dim RetVal As New ResultData

		Try
			Success = True
			UpdateStatusBarMsg("Generating CSR files...", WORK_COLOR)

			'Prepare GUI for updates by the password manager
			PASS_TRACK.StartPasswordPrompts()

			'Prepare secure tracker for new attempts
			m_SecureTracker.ClearMacsForApproval()

			'Get the starting timestamp
			TimeStamp = System.DateTime.Now

			'Make sure necessary path exists
			If Success Then
				If String.IsNullOrWhiteSpace(FilePath) Then
					Success = False
					RetVal.ErrorMsg = "A valid CSR Storage Location must be selected."

				ElseIf Not FileControl.EnsurePathExists(FilePath) Then
					Success = False
					RetVal.ErrorMsg = "The CSR Storage Location could not be initialized."
				End If
			End If

			'Get the network settings
			If Success AndAlso Not dbAccess.NetOptions_GetOptions(m_NetOps) Then
				m_NetOps = New dbNetOption
				InitDefaults(m_NetOps)
			End If

			If Success Then
				'Keep processing until done.  Each round tries the items, optionally retries the
				'items that the user approves for unsecure communication, and then prompts for
				'passwords if any items failed due to an unknown password.
				Finished = False
				PromptedUnsecure = False
				TriedPasswd = False
				RunningItems = New List(Of WorkItem)
				SkipItems = New HashSet(Of String)
				Generator = New GenerateDeviceFileDelgate(AddressOf GenerateDeviceFile)

				' Each round runs up to two passes. The first pass tries every unfinished item, or
				' after a password prompt only items whose password was rejected. The second pass
				' retries only the items the user approved for unsecured communication. The loop
				' ends on cancel, on a stalled wait, or when no new password is supplied.
				Do Until Finished
					'Clear previous skip items
					SkipItems.Clear()

					For TryCount = 1 To 2
						'Add WorkItems to the queue
						RunningItems.Clear()
						m_LocalIP = clsNetInterface.GetLocalIPAddress()
						For Each Work In WorkItems
							'Reset the result flag
							ResultProc = False
							MacNum = Work.MacNum
							' One timestamp is shared by every item and every retry in the run, so
							' a retried device gets the same file name as its earlier attempt.
							Work.TimeStamp = TimeStamp

							'Make sure that the item has not already been processed
							If Not Work.ItemResult Then
								If (TryCount = 1) Then
									If TriedPasswd Then
										'After a password prompt, process only items with invalid passwords
										ResultProc = Work.BadPasswd
										' The flag is cleared before the retry. GenerateDeviceFile
										' sets it again if the new password is also rejected.
										Work.BadPasswd = False
									Else
										'First pass of first loop will try all items
										ResultProc = True
									End If
								ElseIf SkipItems.Contains(MacNum) Then
									'Second pass processes only items with skip status marked
									ResultProc = True
								End If
							End If

							If ResultProc Then
								If m_Token.IsCancellationRequested Then
									Success = False
									UpdateItemStatus(Work.lvItem, "Aborted", FAIL_COLOR)
								Else
									'Verify that the thread limit has not been reached
									If (RunningItems.Count >= m_NetOps.MaxThreads) AndAlso _
									 WaitForAndProcessThread(Generator, RunningItems) Then AnySuccess = True

									' Checked again because waiting for a free slot can take long
									' enough for the user to cancel.
									If m_Token.IsCancellationRequested Then
										Success = False
										UpdateItemStatus(Work.lvItem, "Aborted", FAIL_COLOR)
									Else
										'Reset the async item
										AsyncItem = Nothing

										'Set initial status
										UpdateItemStatus(Work.lvItem, "Generating...", WORK_COLOR)

										'Start the new work item
										Try
											AsyncItem = Generator.BeginInvoke(FilePath, CSRInfo, Work, Nothing, Nothing)
										Catch ex As Exception
											Trace.WriteLine(ex.ToString)
										End Try
										' A failed start leaves the item out of RunningItems, so
										' it is never waited on and keeps ItemResult False.
										If AsyncItem Is Nothing Then
											'Unable to start the item thread
											Success = False
											UpdateItemStatus(Work.lvItem, "Tool Error", FAIL_COLOR)
										Else
											'Add the item thread to the list of running items
											Work.IAsync = AsyncItem
											RunningItems.Add(Work)
											milliseconds(125)
										End If
									End If
								End If
							End If
						Next

						'Wait for all items to complete processing
						Do While RunningItems.Count > 0
							OldCount = RunningItems.Count
							If WaitForAndProcessThread(Generator, RunningItems) Then AnySuccess = True
							' If a wait removed no item, stop waiting and mark the run failed. The
							' items left in RunningItems then end both the pass loop and the round
							' loop.
							If RunningItems.Count > 0 AndAlso RunningItems.Count = OldCount Then
								Success = False
								Exit Do
							End If
						Loop

						'End the loop if complete
						If TryCount = 2 OrElse Finished OrElse PromptedUnsecure OrElse RunningItems.Count > 0 OrElse _
						  m_Token.IsCancellationRequested Then Exit For

						'Determine if a second pass with limited fields should occur
						PromptedUnsecure = True
						' The unsecured prompt is shown at most once per run. PromptedUnsecure is
						' never reset, so later password rounds never make a second pass.
						SkipItems = m_SecureTracker.PromptForUnsecure()
						If SkipItems.Count = 0 Then Exit For
						For Each Work In WorkItems
							MacNum = Work.MacNum
							If SkipItems.Contains(MacNum) Then
								UpdateItemStatus(Work.lvItem, "", WORK_COLOR)
							End If
						Next
					Next

					'Further rounds only retry items with invalid passwords
					TriedPasswd = True

					'Mark the passwords as no longer in use
					PASS_TRACK.RemoveExtraPasswdNotUsed()

					'Determine if passwords should be prompted for
					If m_Token.IsCancellationRequested Or RunningItems.Count > 0 Then
						' Stop when cancelled or when items are still outstanding. Otherwise
						' prompt for passwords, and stop if GetNewPassword returns False, which
						' includes the case of no rejected passwords.
						Finished = True
					ElseIf Not Finished AndAlso Not GetNewPassword(WorkItems) Then
						Finished = True
					End If
				Loop

				'Mark the passwords as no longer in use
				PASS_TRACK.RemoveExtraPasswdNotUsed()
			End If

			'Determine if the settings should be saved
			If AnySuccess And AutoSave Then
				' A new entry gets a record ID only here, after at least one device succeeded.
				' FillEntriesList marshals itself to the UI thread.
				If CSRInfo.CSRID = NONE_ID Then
					CSRInfo.CSRID = dbAccess.CSRInfo_GetNextID(NONE_ID)
				End If

				If CSRInfo.CSRID <> NONE_ID Then
					If dbAccess.CSRInfo_AddEdit(CSRInfo) Then
						'Refresh the entry in the list
						m_MainNeedsRefresh = True
						FillEntriesList(CSRInfo.CSRID)
					End If
				End If
			End If

		Catch ex As Exception
			Success = False
			Trace.WriteLine(ex.ToString)
		Finally
			' The run reports success only if nothing failed and every work item has ItemResult
			' True. Otherwise ErrorMsg is kept for the status bar.
			If Success AndAlso Not AllItemsSuccessful(WorkItems) Then
				Success = False
			End If
			If Success Then
				RetVal.Result = True
				RetVal.ErrorMsg = String.Empty
			End If
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' Handles the completion of the GenerateAllFiles function
	''' </summary>
	''' <param name="ar">An IAsyncResult containing the outcome of the async function</param>
	Private Sub GenerateAllComplete(ByVal ar As IAsyncResult)
		' Called on a worker thread when GenerateAllFiles ends. EndInvoke must use the same
		' m_Deleg that started the call.
		Dim Msg As String
		Dim ARVal As ResultData = Nothing

		Try
			Try
				ARVal = m_Deleg.EndInvoke(ar)

			Catch ex As Exception
				Trace.WriteLine(ex.ToString)
			Finally
				If ARVal Is Nothing Then ARVal = New ResultData
			End Try

			If ARVal.Result Then
				Msg = "CSR files were generated for all selected devices."
				UpdateStatusBarMsg(Msg, GOOD_COLOR)
			Else
				Msg = ARVal.ErrorMsg
				If String.IsNullOrWhiteSpace(Msg) Then
					Msg = "CSR files were not generated for all selected devices."
				End If
				UpdateStatusBarMsg(Msg, FAIL_COLOR)
			End If

			' m_SecureNeedsRefresh is read here, before SetEnvironmentNormal clears it in the
			' Finally block.
			If m_SecureNeedsRefresh Then
				frmMaine.DefInstance.RefreshSecureComm()
				m_SecureNeedsRefresh = False
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		Finally
			SetEnvironmentNormal()
		End Try
	End Sub

	''' <summary>
	''' Handles the data transfer for a single device
	''' </summary>
	''' <param name="FilePath">A String containing the storage location of the CSR files</param>
	''' <param name="CSRInfo">A Class containing the certificate information</param>
	''' <param name="Item">A WorkItem containing the item to process</param>
	''' <returns>A ResultData object containing the outcome of the operation</returns>
	Private Function GenerateDeviceFile(ByVal FilePath As String, ByVal CSRInfo As dbCSRInfo, ByVal Item As WorkItem) As ResultData
		' Runs on a pool thread, several at once, up to MaxThreads. It must not touch controls
		' except through UpdateItemStatus. Item.BadPasswd set here is read by GenerateAllFiles
		' after EndInvoke.
		Dim MacNum As String
		Dim IPAddr As String
		Dim DevType As Integer
		Dim BoxName As String
		Dim Version As Version
		Dim DevParams As DeviceParams
		Dim UseSecureComm As Boolean
		Dim PlatformTag As String
		Dim TempPath As String
		Dim CSRInFile As String
		Dim CSRBaseFile As String
		Dim CSRGenFile As String
		Dim CSROutFile As String

		Dim FileResults As FTPResult
		Dim PasswdList As List(Of clsPasswdItem)
		Dim SecureInfo As SecureParams
		Dim RetVal As New ResultData

		Try
			MacNum = Item.MacNum
			DevType = Item.DevType
			IPAddr = Item.IPAddr
			Version = Item.VersObj
			PlatformTag = Item.PlatformTag
			BoxName = Item.BoxName

			' CSRInFile is the same name for every device, so concurrent items differ in
			' CSRGenFile only through TempPath.
			TempPath = DataFiles.CreateDeviceDataDir(VoipShared.PATH_DATA, MacNum)
			If String.IsNullOrWhiteSpace(TempPath) Then
				RetVal.ErrorMsg = "File Cache Error"
				GoTo CleanUp
			End If
			CSRInFile = DataFiles.GetFileName(DeviceEnums.VoipFiles.CSR_Gen)
			CSRGenFile = IO.Path.Combine(TempPath, CSRInFile)

			CSRBaseFile = Item.BuildFileName()
			If String.IsNullOrWhiteSpace(CSRBaseFile) Then
				RetVal.ErrorMsg = String.Format("File Name Creation Error")
				GoTo CleanUp
			End If
			CSROutFile = IO.Path.Combine(FilePath, CSRBaseFile)

			'Generate the cert file
			Dim CSRWriter As clsFileWriter
			Dim result As Boolean

			CSRWriter = New clsFileWriter
			CSRWriter.WindowsPlatform = DEVINFO(DevType).WindowsPlatform
			result = CSRWriter.WriteCSRGenFile(CSRGenFile, CSRInfo)
			If Not result Then
				RetVal.ErrorMsg = String.Format("Write Error: {0}", CSRInFile)
				GoTo CleanUp
			End If

			' Checked before contacting the device so a cancel skips the connection entirely.
			If m_Token.IsCancellationRequested Then
				RetVal.ErrorMsg = "Aborted"
				GoTo CleanUp
			End If
			UseSecureComm = DEVINFO(DevType).AlwaysSecureComm(PlatformTag)

			'Get the secure communication object
			SecureInfo = m_SecureTracker.GetSecureParams(MacNum, UseSecureComm)

			'Get the device parameters and generate the file
			DevParams = New DeviceParams(MacNum, IPAddr, DevType, Version)

			'Get the passwords to check
			PasswdList = PASS_TRACK.GetPasswdsAsItems(DEVINFO(DevType).CommSettings.Passwd)

			'Use the system to generate files
			Using FileControl As New clsBoxFTP(m_ShellOps)
				' The cancel token is also handed to the transfer object.
				FileControl.Initialize(DevParams, SecureInfo, m_NetOps, PasswdList, m_Token.Token, m_LocalIP)
				FileResults = FileControl.GenerateCSR(TempPath, CSRGenFile, CSROutFile)
			End Using
			m_SecureTracker.SetItemResult(MacNum, FileResults)
			If FileResults.SecurityChanged Then
				m_SecureNeedsRefresh = True
			End If

			'Set the password as used
			If Not FileResults.BadPasswd And FileResults.WasVerified Then
				' A password is recorded as used only when the device verified it and did not
				' reject it.
				PASS_TRACK.SetPasswdUsed(FileResults.PasswdWasDefault, FileResults.PasswdUsed)
			End If

			If FileResults.Success Then
				RetVal.Result = True
				RetVal.ErrorMsg = String.Empty
			ElseIf FileResults.BadPasswd Then
				Item.BadPasswd = True
				RetVal.ErrorMsg = "Invalid Password"
			ElseIf Not RetVal.HasMessage Then
				If FileResults.HasMessage Then RetVal.ErrorMsg = FileResults.ErrorMsg
			End If

CleanUp:
			Exit Try

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' Determine if a specific item exists in the CSR file set
	''' </summary>
	''' <param name="MacNum">A string containing the MAC address</param>
	''' <returns>True if successful</returns>
	Private Function GetItemImage(ByVal MacNum As String) As Integer
		Dim FileMac As String
		Dim RetVal As Integer = IMG_BLANK

		Try
			SyncLock m_FileMacLock
				If (m_FileMacSet IsNot Nothing) AndAlso (m_FileMacSet.Count > 0) Then
					FileMac = CSR_Support.BuildFileMac(MacNum)
					If Not String.IsNullOrWhiteSpace(FileMac) Then
						If m_FileMacSet.Contains(FileMac) Then
							RetVal = IMG_CERT
						End If
					End If
				End If
			End SyncLock

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' Prompts the user for a new password
	''' </summary>
	''' <param name="WorkItems">A List containing WorkItems</param>
	''' <returns>A Boolean containing True if the status has changed</returns>
	Private Function GetNewPassword(ByVal WorkItems As List(Of WorkItem)) As Boolean
		Dim RetVal As Boolean
		Dim Total As Integer
		Dim SingleMode As Boolean

		Try
			RetVal = False
			Total = 0
			If WorkItems IsNot Nothing AndAlso WorkItems.Count > 0 Then
				'Count the number of items with bad passwords
				For Each Work As WorkItem In WorkItems
					If Work.BadPasswd Then
						Total = Total + 1
					End If
				Next

				'Determine if a prompt is needed
				If (Total > 0) Then
					SingleMode = False
					' The single-device prompt is used only when the dialog is for one MAC and
					' exactly one password failed.
					If Total = 1 AndAlso Not String.IsNullOrWhiteSpace(SingleMac) Then
						SingleMode = True
					End If
					RetVal = PASS_TRACK.ShowPasswordForm(False, SingleMode, Total, False, Me)
				End If
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' Gets the ID for the selected entry
	''' </summary>
	''' <returns>An integer containing the selected entry ID</returns>
	Private Function GetSelectedEntryID() As Integer
		Dim Item As clsItemForList
		Dim RetVal As Integer = NONE_ID

		Try
			If (lbEntries.SelectedItem IsNot Nothing) Then
				Item = DirectCast(lbEntries.SelectedItem, clsItemForList)
				RetVal = Item.ItemVal
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' Configures the initial state of the controls
	''' </summary>
	Private Sub InitializeControls()
		Try
			cmdGenerate.ForeColor = WORK_COLOR
			txtCommonName.MaxLength = 64
			txtOrgName.MaxLength = 64
			txtOrgUnit.MaxLength = 64
			txtCity.MaxLength = 128
			txtState.MaxLength = 128
			' The Country box takes at most 2 characters, and VerifyData rejects fewer, so the
			' code is always exactly 2.
			txtCountry.MaxLength = 2
			txtSubAltNames.MaxLength = 256
			txtDescription.MaxLength = 128

			'Set the auto save setting
			chkAutoSave.Checked = GetBoolFromReg(REG_KEY_AUTO_SAVE_CSR, REG_DEF_AUTO_SAVE_CSR)

			'Prepare the tooltip
			ToolTip1.InitialDelay = 250
			ToolTip1.AutoPopDelay = 8000

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Handles the initial loading of the path field
	''' </summary>
	Private Sub InitializePathField()
		Dim FilePath As String
		Dim SavedPath As String = String.Empty

		Try
			'Create the default path
			m_DefaultPath = System.IO.Path.Combine(VoipShared.PATH_DOCS, BASE_PATH) & "\"
			' A saved path is used only if the folder still exists. Otherwise the default is shown
			' even when missing, and it is created later by Browse, Open or Generate.
			SavedPath = m_DefaultPath

			'Determine if the path has been customized
			FilePath = GetStringFromReg(REG_KEY_CSR_PATH, String.Empty)
			If Not String.IsNullOrWhiteSpace(FilePath) Then
				If System.IO.Directory.Exists(FilePath) Then
					SavedPath = FilePath
				End If
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		Finally
			SetLocationPath(SavedPath)
		End Try
	End Sub

	''' <summary>
	''' Updates all of the images for the items
	''' </summary>
	''' <returns>A Boolean containing True if successful</returns>
	Private Function RefreshDeviceImages() As Boolean
		Dim MacNum As String
		Dim RetVal As Boolean

		Try
			RetVal = True

			lv1.BeginUpdate()
			For Each DevItem As ListViewItem In lv1.Items
				MacNum = DevItem.Name
				DevItem.ImageIndex = GetItemImage(MacNum)
			Next

		Catch ex As Exception
			RetVal = False
			Trace.WriteLine(ex.ToString)
		Finally
			lv1.EndUpdate()
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' Handles selecting an entry based on the index
	''' </summary>
	''' <param name="Index">An integer containing the index entry</param>
	''' <returns>True if successful</returns>
	Private Function SelectEntryByIndex(ByVal Index As Integer) As Boolean
		Dim RetVal As Boolean

		Try
			If (lbEntries.Items.Count > 0) AndAlso (Index >= 0) And (Index < lbEntries.Items.Count) Then
				lbEntries.SelectedIndex = Index
				lbEntries.TopIndex = Index
				RetVal = True
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' Updates the status to indicate an entry was modified
	''' </summary>
	''' <param name="WasChanged">Boolean flag indicating if changes were made</param>
	Private Sub SetEntryChanged(ByVal WasChanged As Boolean)
		Try
			m_EntryChanged = WasChanged
			SetupButtonsForEntry()

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Sets the environment for an active operation
	''' </summary>
	Private Sub SetEnvironmentActive()
		Try
			m_Active = True
			m_SecureNeedsRefresh = False
			Me.Cursor = Cursors.WaitCursor
			InitCancelToken(m_Token)

			gbMain.Enabled = False
			PanelEntries.Enabled = False
			cmdGenerate.Enabled = False
			cmdAll.Enabled = False
			cmdNone.Enabled = False
			cmdBrowse.Enabled = False
			cmdOpen.Enabled = False
			cmdClose.Enabled = False
			cmdCancel.Enabled = True
			cmdCancel.Visible = True

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Sets the environment to normal
	''' </summary>
	Private Sub SetEnvironmentNormal()
		Try
			' May be called from the completion callback on a worker thread. m_Active is cleared
			' last, so input stays blocked until the controls are restored.
			If Me.InvokeRequired Then
				Me.Invoke(New SetEnvironmentNormalDelegate(AddressOf SetEnvironmentNormal))
			Else
				Try
					gbMain.Enabled = True
					PanelEntries.Enabled = True
					Dim deviceListIsEmpty As Boolean = (lv1.Items.Count <= 0)
					cmdGenerate.Enabled = Not deviceListIsEmpty
					cmdAll.Enabled = Not deviceListIsEmpty
					cmdNone.Enabled = Not deviceListIsEmpty
					cmdBrowse.Enabled = True
					cmdOpen.Enabled = True
					cmdClose.Enabled = True
					cmdCancel.Enabled = False
					cmdCancel.Visible = False

					SetupButtonsForEntry()
					SetupDeleteAll()

				Catch ex As Exception
					Trace.WriteLine(ex.ToString)
				Finally
					Me.Cursor = Cursors.Default
					m_SecureNeedsRefresh = False
					m_Active = False
				End Try
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Updates the display of the selected CSR storage location
	''' </summary>
	''' <param name="FilePath">A string containing the file path to display</param>
	Private Sub SetLocationPath(ByVal FilePath As String)
		Try
			If String.IsNullOrWhiteSpace(FilePath) Then
				FilePath = String.Empty
			Else
				FilePath = Trim(FilePath)
			End If
			txtLocation.Text = FilePath
			If Not String.IsNullOrWhiteSpace(FilePath) Then
				' The caret moves to the end so the final folder name stays visible.
				txtLocation.SelectionStart = FilePath.Length
				txtLocation.ScrollToCaret()
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Adjust the button images for the current factor
	''' </summary>
	Private Sub SetupButtonImages()
		Try
			If (m_Scaler.UseLargeImages) Then
				StatusStrip1.ImageScalingSize = New Size(32, 32)
				cmdDeleteAll.Image = My.Resources.RecycleLarge
				cmdBrowse.Image = My.Resources.OpenFolderLarge
				cmdOpen.Image = My.Resources.OpenShortcutLarge
				cmdCancel.Image = My.Resources.CancelLarge
			Else
				StatusStrip1.ImageScalingSize = New Size(16, 16)
				cmdDeleteAll.Image = My.Resources.RecycleSmall
				cmdBrowse.Image = My.Resources.OpenFolderSmall
				cmdOpen.Image = My.Resources.OpenShortcutSmall
				cmdCancel.Image = My.Resources.CancelSmall
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Sets up of the form controls for the selected entry
	''' </summary>
	''' <param name="CSRID">An Integer containing the item to load</param>
	Private Function SetupAllForEntry(ByVal CSRID As Integer) As Boolean
		Dim OldState As Boolean
		Dim EntryRec As dbCSRInfo = Nothing
		Dim RetVal As Boolean

		Try
			RetVal = True

			OldState = m_IgnoreClicks
			m_IgnoreClicks = True
			' On a failed load the fields show a blank record. The changed flag is always cleared.
			m_EntryID = CSRID
			If CSRID <> NONE_ID Then
				If Not dbAccess.CSRInfo_GetItem(CSRID, EntryRec) Then
					RetVal = False
					EntryRec = Nothing
				End If
			End If

			'Use a default record if a valid one does not exist
			If EntryRec Is Nothing Then EntryRec = New dbCSRInfo

			txtCommonName.Text = EntryRec.CommonName
			txtOrgName.Text = EntryRec.OrgName
			txtOrgUnit.Text = EntryRec.OrgUnit
			txtCity.Text = EntryRec.City
			txtState.Text = EntryRec.State
			txtCountry.Text = EntryRec.Country
			txtSubAltNames.Text = EntryRec.SubAltNames
			txtDescription.Text = EntryRec.Description

		Catch ex As Exception
			RetVal = False
			Trace.WriteLine(ex.ToString)
		Finally
			SetEntryChanged(False)
			m_IgnoreClicks = OldState
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' Handles the states of the add / update / delete buttons
	''' </summary>
	Private Sub SetupButtonsForEntry()
		Try
			'Handle the add button
			cmdAdd.Enabled = m_EntryChanged

			'Delete button is always disabled with no entry.
			If m_EntryID = NONE_ID Then
				cmdUpdate.Enabled = False
				cmdDelete.Enabled = False

			Else
				'Enable the update and delete button if a valid entry is selected.
				cmdUpdate.Enabled = m_EntryChanged
				cmdDelete.Enabled = True
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Sets the enable state of the Delete All button
	''' </summary>
	Private Sub SetupDeleteAll()
		Try
			If lbEntries.Items.Count > 1 Then
				cmdDeleteAll.Enabled = True
			Else
				cmdDeleteAll.Enabled = False
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Handles setting the from to single or multiple mode
	''' </summary>
	Private Sub SetupForSingle()
		Try

			If String.IsNullOrWhiteSpace(SingleMac) Then
				'if the single mac is not populated all and none buttons are visible
				cmdAll.Visible = True
				cmdNone.Visible = True
			Else
				' determine our shift
				Dim iShift As Integer
				' Shift is the gap from the All button to the label, 138 - 12 = 126 at design
				' size. Moving the label and box left by it and widening the box by the same
				' amount keeps the right edge fixed.
				iShift = lblLocation.Left - cmdAll.Left
				'if the single mac is populated all and all none buttons are not visible
				cmdAll.Visible = False
				cmdNone.Visible = False

				'move our labels and textbox back their horizontal amount
				lblLocation.Left = lblLocation.Left - iShift
				txtLocation.Left = txtLocation.Left - iShift
				txtLocation.Width = txtLocation.Width + iShift
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Update the status of an item
	''' </summary>
	''' <param name="lvItem">The ListViewItem to update</param>
	''' <param name="StatusText">The status text</param>
	''' <param name="StatusColor">The color of the status text</param>
	Private Sub UpdateItemStatus(ByVal lvItem As ListViewItem, ByVal StatusText As String, ByVal StatusColor As Color)
		Try
			UpdateItemStatusExt(lvItem, StatusText, StatusColor, False)

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Update the status of an item
	''' </summary>
	''' <param name="lvItem">The ListViewItem to update</param>
	''' <param name="StatusText">The status text</param>
	''' <param name="StatusColor">The color of the status text</param>
	''' <param name="RefreshImage">A Boolean containing True if the image should be reloaded</param>
	Private Sub UpdateItemStatus(ByVal lvItem As ListViewItem, ByVal StatusText As String, ByVal StatusColor As Color, _
	  ByVal RefreshImage As Boolean)
		Try
			UpdateItemStatusExt(lvItem, StatusText, StatusColor, RefreshImage)

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Extension routine to update the status of an item
	''' </summary>
	''' <param name="lvItem">The ListViewItem to update</param>
	''' <param name="StatusText">The status text</param>
	''' <param name="StatusColor">The color of the status text</param>
	''' <param name="RefreshImage">A Boolean containing True if the image should be reloaded</param>
	Private Sub UpdateItemStatusExt(ByVal lvItem As ListViewItem, ByVal StatusText As String, ByVal StatusColor As Color, _
	  ByVal RefreshImage As Boolean)
		Dim MacNum As String

		Try
			If lvItem IsNot Nothing Then
				'request another thread to perform the action if necessary
				If lv1.InvokeRequired Then
					' BeginInvoke does not block the worker, and posted updates run in order on
					' the UI thread.
					lv1.BeginInvoke(New UpdateItemStatusExtDelegate(AddressOf UpdateItemStatusExt), New Object() {lvItem, _
					  StatusText, StatusColor, RefreshImage})
				Else
					lvItem.SubItems(chStatus.Index).Text = StatusText
					lvItem.SubItems(chStatus.Index).ForeColor = StatusColor
					If RefreshImage Then
						MacNum = lvItem.Name
						lvItem.ImageIndex = GetItemImage(MacNum)
					End If
				End If
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Handles updating the info text
	''' </summary>
	''' <param name="MsgText">A String containing the message text</param>
	''' <param name="MsgColor">The text color of the message</param>
	Private Sub UpdateStatusBarMsg(ByVal MsgText As String, ByVal MsgColor As Color)
		Try
			If Me.InvokeRequired Then
				' Posted asynchronously so worker threads do not wait on the UI.
				Me.BeginInvoke(New UpdateStatusBarMsgDelegate(AddressOf UpdateStatusBarMsg), New Object() {MsgText, MsgColor})
			Else
				StatusLabelMsg.Text = If(String.IsNullOrWhiteSpace(MsgText), " ", MsgText)
				StatusLabelMsg.ForeColor = MsgColor
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Ensures all fields are present for saving and data backup
	''' </summary>
	''' <param name="MsgShown">Flag for a shown message</param>
	''' <param name="Rec">An object containing the set of entered values</param>
	''' <returns>True if successful</returns>
	Private Function VerifyData(ByRef MsgShown As Boolean, ByRef Rec As dbCSRInfo) As Boolean
		' Required fields are checked in the order CN, O, L, ST, C, stopping at the first failure.
		' Trimmed text is written back while clicks are ignored, so trimming does not mark the
		' entry changed. Rec is Nothing whenever the result is False.
		Dim CheckVal As String
		Dim FieldVal As String
		Dim Item As Control = Nothing
		Dim OldState As Boolean
		Dim RetVal As Boolean

		Try
			RetVal = False
			MsgShown = False
			CheckVal = String.Empty

			'Suspend click handling
			OldState = m_IgnoreClicks
			m_IgnoreClicks = True

			'Set the default result
			Rec = New dbCSRInfo
			Me.Cursor = Cursors.WaitCursor

			'Common Name
			If String.IsNullOrWhiteSpace(CheckVal) And Not MsgShown Then
				FieldVal = Trim(txtCommonName.Text)
				txtCommonName.Text = FieldVal
				If String.IsNullOrWhiteSpace(FieldVal) Then
					CheckVal = "A valid Common Name is required."
					Item = txtCommonName
				Else
					Rec.CommonName = FieldVal
				End If
			End If

			'Organization Name
			If String.IsNullOrWhiteSpace(CheckVal) And Not MsgShown Then
				FieldVal = Trim(txtOrgName.Text)
				txtOrgName.Text = FieldVal
				If String.IsNullOrWhiteSpace(FieldVal) Then
					CheckVal = "A valid Organization Name is required."
					Item = txtOrgName
				Else
					Rec.OrgName = FieldVal
				End If
			End If

			'City
			If String.IsNullOrWhiteSpace(CheckVal) And Not MsgShown Then
				FieldVal = Trim(txtCity.Text)
				txtCity.Text = FieldVal
				If String.IsNullOrWhiteSpace(FieldVal) Then
					CheckVal = "A valid City / Locality Name is required."
					Item = txtCity
				Else
					Rec.City = FieldVal
				End If
			End If

			'State
			If String.IsNullOrWhiteSpace(CheckVal) And Not MsgShown Then
				FieldVal = Trim(txtState.Text)
				txtState.Text = FieldVal
				If String.IsNullOrWhiteSpace(FieldVal) Then
					CheckVal = "A valid State / Province is required."
					Item = txtState
				Else
					Rec.State = FieldVal
				End If
			End If

			'Country
			If String.IsNullOrWhiteSpace(CheckVal) And Not MsgShown Then
				FieldVal = Trim(txtCountry.Text)
				txtCountry.Text = FieldVal
				If String.IsNullOrWhiteSpace(FieldVal) Then
					CheckVal = "A valid Country is required."
					Item = txtCountry
				ElseIf FieldVal.Length < 2 Then
					CheckVal = "The Country code must contain 2 characters."
					Item = txtCountry
				Else
					Rec.Country = FieldVal
				End If
			End If

			''''''
			'Check the optional fields.  These always succeed
			''''''
			'Organizational Unit
			If String.IsNullOrWhiteSpace(CheckVal) And Not MsgShown Then
				FieldVal = Trim(txtOrgUnit.Text)
				txtOrgUnit.Text = FieldVal
				If String.IsNullOrWhiteSpace(FieldVal) Then
					Rec.OrgUnit = String.Empty
				Else
					Rec.OrgUnit = FieldVal
				End If
			End If

			'Subject Alternative Name(s)
			If String.IsNullOrWhiteSpace(CheckVal) And Not MsgShown Then
				FieldVal = Trim(txtSubAltNames.Text)
				txtSubAltNames.Text = FieldVal
				If String.IsNullOrWhiteSpace(FieldVal) Then
					Rec.SubAltNames = String.Empty
				Else
					Rec.SubAltNames = FieldVal
				End If
			End If

			'Content Description
			If String.IsNullOrWhiteSpace(CheckVal) And Not MsgShown Then
				FieldVal = Trim(txtDescription.Text)
				txtDescription.Text = FieldVal
				If String.IsNullOrWhiteSpace(FieldVal) Then
					Rec.Description = String.Empty
				Else
					Rec.Description = FieldVal
				End If
			End If

			'Verification succeeded
			If String.IsNullOrWhiteSpace(CheckVal) And Not MsgShown Then
				RetVal = True
			Else
				'Display the message
				If Not MsgShown Then
					MsgShown = True
					Me.Cursor = Cursors.Default
					m_IgnoreClicks = OldState
					MsgBox(CheckVal, MsgBoxStyle.Exclamation, "Invalid Data")
				End If

				'Focus on the invalid control
				If Item IsNot Nothing AndAlso Item.Enabled Then
					Item.Focus()
				End If
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		Finally
			m_IgnoreClicks = OldState
			Me.Cursor = Cursors.Default
			If Not RetVal Then Rec = Nothing
		End Try

		Return RetVal
	End Function

	''' <summary>
	''' Handles the processing of a thread
	''' </summary>
	''' <param name="deleg">A GenerateDeviceFileDelgate to process the item</param>
	''' <param name="workList">A List containing the work items to process</param>
	''' <returns>True if an item was generated successfully or no items were running</returns>
	Private Function WaitForAndProcessThread(ByRef deleg As GenerateDeviceFileDelgate, ByRef workList As List(Of WorkItem)) As Boolean
		' Handles are collected in list order, so the index WaitForDoneHandle returns is also the
		' position in workList. Returns True when the finished item succeeded or when nothing was
		' running.
		Dim MacNum As String
		Dim addedToFileSet As Boolean
		Dim RetVal As Boolean

		Try
			RetVal = False
			Dim ErrMsg As String
			Dim i As Integer
			Dim Index As Integer
			Dim CSRResult As ResultData = Nothing
			Dim WaitHandles As Threading.WaitHandle()
			Dim Work As WorkItem

			If workList.Count = 0 Then
				RetVal = True
				GoTo CleanUp
			End If

			'Cache the list of handles
			ReDim WaitHandles(workList.Count - 1)
			For i = 0 To workList.Count - 1
				WaitHandles(i) = workList(i).IAsync.AsyncWaitHandle
			Next

			'Wait for at least one thread to complete
			Index = WaitForDoneHandle(WaitHandles)

			'Get the completed item
			Work = workList.Item(Index)
			workList.RemoveAt(Index)
			MacNum = Work.MacNum

			Try
				CSRResult = deleg.EndInvoke(Work.IAsync)

			Catch ex As Exception
				Trace.WriteLine(ex.ToString)
			Finally
				If CSRResult Is Nothing Then CSRResult = New ResultData
			End Try

			'update the status
			If CSRResult.Result Then
				RetVal = True
				Work.ItemResult = True
				' The image is refreshed only when this MAC was newly added to the file set.
				addedToFileSet = AddToFileMacSet(MacNum)
				UpdateItemStatus(Work.lvItem, "Successful", GOOD_COLOR, addedToFileSet)
			Else
				ErrMsg = CSRResult.ErrorMsg
				If String.IsNullOrWhiteSpace(ErrMsg) Then
					ErrMsg = "Failed"
				Else
					' Line feeds are replaced so a multi-line error fits in the single status
					' cell.
					ErrMsg = ErrMsg.Replace(ControlChars.Lf, " ")
				End If
				UpdateItemStatus(Work.lvItem, ErrMsg, FAIL_COLOR)
			End If

			'Destroy the async item
			Work.IAsync.AsyncWaitHandle.Dispose()
			Work.IAsync = Nothing

CleanUp:
			Exit Try
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function

#End Region


#Region "Private Classes"

	''' <summary>
	''' Names files as MAC_yyyyMMdd_HHmmss.csr, or MAC_yyyyMMdd_HHmmss_Name.csr when a usable device
	''' name exists. The MAC part is 12 upper-case characters with no dashes.
	''' </summary>
	Private Class CSR_Support

#Region "Constants"

		Friend Const FILE_MAC_SIZE As Integer = 12

#End Region

#Region "Public Subs and Functions"

		''' <summary>
		''' Handles identifying the MAC used in the file system
		''' </summary>
		''' <param name="MacNum">A String containing the MAC address</param>
		''' <returns>A String containing the file system MAC</returns>
		Friend Shared Function BuildFileMac(ByVal MacNum As String) As String
			' Only dashes are removed. A dashed MAC of 17 characters minus 5 dashes gives 12. Any
			' other separator leaves the wrong length and yields an empty string.
			Dim MyMac As String
			Dim RetVal As String = String.Empty

			Try
				If Not String.IsNullOrWhiteSpace(MacNum) Then
					MyMac = MacNum.ToUpper
					MyMac = MyMac.Replace("-", "")
					If MyMac.Length = FILE_MAC_SIZE Then
						RetVal = MyMac
					End If
				End If

			Catch ex As Exception
				Trace.WriteLine(ex.ToString)
			End Try

			Return RetVal
		End Function

		''' <summary>
		''' Handles generating the base CSR file name
		''' </summary>
		''' <param name="MacNum">A String containing the MAC address</param>
		''' <param name="TimeStamp">A Date containing the item timestamp</param>
		''' <param name="BoxName">A String containing the device name</param>
		''' <returns>A String containing the filename or empty if an error occured</returns>
		Friend Shared Function BuildFileName(ByVal MacNum As String, ByVal TimeStamp As Date, ByVal BoxName As String) As String
			Dim FileMac As String
			Dim FileDate As String
			Dim FileName As String = String.Empty
			Dim FileNameExt As String
			Dim RetVal As String = String.Empty

			Try
				'Get the necessary parameters
				FileMac = BuildFileMac(MacNum)
				If String.IsNullOrWhiteSpace(FileMac) Then GoTo CleanUp
				FileDate = String.Format("{0:yyyyMMdd_HHmmss}", TimeStamp)

				Try
					'Display the name if it is set and different from the MAC
					If Not String.IsNullOrWhiteSpace(BoxName) Then
						' The name is left out when it equals the MAC, ignoring case.
						If BoxName.ToUpper <> MacNum.ToUpper Then
							FileName = BoxName
							'strip invalid characters out of the name
							FileName = Regex.Replace(FileName, "[^a-zA-Z0-9_-]+", "")
							'trim any dashes or underscores from the Leading/Trailing edge
							FileName = FileName.Trim("-"c, "_"c, " "c)
							'remove trailing and leading blanks ( prob not needed again )
							FileName = FileName.Trim
							If String.IsNullOrWhiteSpace(FileName) Then
								FileName = String.Empty
							End If
						End If
					End If

				Catch ex As Exception
					FileName = String.Empty
				End Try

				'Build the name
				If String.IsNullOrWhiteSpace(FileName) Then
					FileNameExt = String.Format("{0}_{1}.csr", FileMac, FileDate)
				Else
					FileNameExt = String.Format("{0}_{1}_{2}.csr", FileMac, FileDate, FileName)
				End If
				RetVal = FileNameExt

CleanUp:
				Exit Try
			Catch ex As Exception
				Trace.WriteLine(ex.ToString)
			End Try

			Return RetVal
		End Function

		''' <summary>
		''' Determines the MAC address in a CSR file
		''' </summary>
		''' <param name="FileName">A string containing the name of the CSR file</param>
		''' <returns>A string containing the CSR address</returns>
		Friend Shared Function ExtractFileMac(ByVal FileName As String) As String
			Dim FileMac As String
			Dim RetVal As String = String.Empty

			Try
				' InStr is 1-based, so an underscore at 13 means exactly 12 characters precede it.
				' BuildFileMac then upper-cases them and rejects the text if it contained dashes.
				If Not String.IsNullOrWhiteSpace(FileName) AndAlso FileName.Length > FILE_MAC_SIZE AndAlso InStr(FileName, "_") = 13 Then
					FileMac = Mid(FileName, 1, FILE_MAC_SIZE)
					FileMac = BuildFileMac(FileMac)
					If Not String.IsNullOrWhiteSpace(FileMac) Then
						RetVal = FileMac
					End If
				End If

			Catch ex As Exception
				Trace.WriteLine(ex.ToString)
			End Try

			Return RetVal
		End Function

#End Region

	End Class

	''' <summary>
	''' Result defaults to False, so any early exit reports failure.
	''' </summary>
	Private Class ResultData

#Region "Properties"

		Public Property Result As Boolean = False
		Public Property ErrorMsg As String = String.Empty

		Public ReadOnly Property HasMessage As Boolean
			Get
				If String.IsNullOrWhiteSpace(ErrorMsg) Then
					Return False
				Else
					Return True
				End If
			End Get
		End Property

#End Region

	End Class

	''' <summary>
	''' BadPasswd is set on a pool thread and read after EndInvoke. ItemResult is set only by
	''' WaitForAndProcessThread. lvItem is changed only through UpdateItemStatus.
	''' </summary>
	Private Class WorkItem

#Region "Properties"

		Public Property MacNum As String = ""
		Public Property IPAddr As String = ""
		Public Property DevType As Integer = 0
		Public Property PlatformTag As String = ""
		Public Property BoxName As String = ""
		Public Property TimeStamp() As Date
		Public Property BadPasswd As Boolean = False
		Public Property ItemResult As Boolean = False
		Public Property VersObj As Version = Nothing
		Public Property lvItem As ListViewItem = Nothing
		Public Property IAsync As IAsyncResult = Nothing

#End Region


#Region "Public Subs and Functions"

		''' <summary>
		''' Handles identifying the CSR file name to use
		''' </summary>
		''' <returns>A String containing the file name or empty if an error occured</returns>
		Public Function BuildFileName() As String
			Dim RetVal As String = String.Empty

			Try
				RetVal = CSR_Support.BuildFileName(MacNum, TimeStamp, BoxName)

			Catch ex As Exception
				Trace.WriteLine(ex.ToString)
			End Try

			Return RetVal
		End Function

#End Region

	End Class

#End Region


End Class
