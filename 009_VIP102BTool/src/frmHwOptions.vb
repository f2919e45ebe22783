' A form that lists the optional hardware features a device can have, with a checkbox for each
' showing whether it is present, and writes checkbox changes back to the database in a single
' transaction. On Load, LoadData builds the list from the device's box record, its feature set and
' each option's stored enabled flag. User edits mark the form as having pending changes through
' SetChangedState; Apply then calls SaveData, which sends each list item, keyed by its Tag, to a
' per-option save helper, and Cancel reloads. m_IgnoreClicks keeps item checks made by code from
' counting as edits, and m_InfoChanged blocks Copy until changes are applied or canceled.
Option Strict On
Option Explicit On 

Imports System.Windows.Forms
Imports VoipDeviceInfo.TypeDefs
Imports VoipDeviceInfo
Imports VoipDataAccess.DataItems

Friend Class frmHwOptions

    ''' <summary>
    ''' Device key used by every lookup and save; LoadData reads it on Load, so it needs setting
    ''' before the form is shown, and SaveData refuses to save when it is empty.
    ''' </summary>
    Private m_MacNum As String
    ''' <summary>
    ''' Holds -1 until the box record loads; SaveFlasherOption uses it to pick the flash style.
    ''' </summary>
    Private m_DevType As Integer
    Private m_NumChannels As Integer
    Private m_VersObj As System.Version
    ''' <summary>
    ''' Filled by Features_GetDeviceSet and passed to GetHardwareOptions, which decides which
    ''' options appear in the list.
    ''' </summary>
    Private m_FeatSet As VoipDeviceInfo.FeatureSet
    ''' <summary>
    ''' True while the list holds unapplied edits; changed only through SetChangedState, and it
    ''' blocks Copy and makes SaveData either save or, in notify-only mode, complain.
    ''' </summary>
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' ItemChecked fires for item checks set by code as well as for user clicks, so this flag is
    ''' raised while the list is filled to keep loading from counting as an edit.
    ''' </summary>
    Private m_IgnoreClicks As Boolean
    ''' <summary>
    ''' Tracks the current scaling factor and decides between large and small button images.
    ''' </summary>
    Private m_Scaler As New GuiScaler

    ''' <summary>
    ''' Runs when WinForms scales the form; the base scaling happens first, the scaler then takes
    ''' the new factor, and the button images are chosen again for the new size.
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
    ''' The guard is raised before LoadData, which saves and restores it, so it is still True on
    ''' return and this Finally clears it; the Finally also resets the pending state even if loading
    ''' throws.
    ''' </summary>
    Private Sub frmHwOptions_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            m_IgnoreClicks = True
            m_VersObj = VersFuncs.DefaultVersion
            lblMsg.ForeColor = WORK_COLOR
            lblMsg.Text = "Select any optional features that are present" & vbNewLine & _
                          "on this device and click 'Apply' to make changes."
            LoadData()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            SetChangedState(False)
            m_IgnoreClicks = False
        End Try
    End Sub

    Public Property MacNum() As String
        Get
            MacNum = m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

    ''' <summary>
    ''' With NotifyOnly False, SaveData never sets MsgShown, so any failed save ends in this generic
    ''' message. With nothing pending, SaveData returns True and nothing is shown.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdApply.Click
        Dim MsgShown As Boolean
        Try
            If Not SaveData(False, MsgShown) AndAlso Not MsgShown Then
                MsgBox("Changes could not be saved for this device.", MsgBoxStyle.Exclamation, "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Discards checkbox edits by reloading from the database; LoadData's Finally clears the
    ''' pending state.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Try
            LoadData()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Copying is refused while edits are pending, which matches SetChangedState disabling this
    ''' button in that state. The copy dialog is modal and is disposed once it closes.
    ''' </summary>
    Private Sub cmdCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCopy.Click
        Try
            If m_InfoChanged Then
                MsgBox("Changes must be applied or canceled before continuing.", MsgBoxStyle.Exclamation, "Apply Option Changes")
            Else
                Me.Cursor = Cursors.WaitCursor
                With New frmCopySettings
                    .CopyType = frmCopySettings.CopyTypes.CopyHwOptions
                    .MacNum = m_MacNum
                    .ShowDialog()
                    .Dispose()
                End With
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub lvOptions_ItemChecked(ByVal sender As Object, ByVal e As ItemCheckedEventArgs) Handles lvOptions.ItemChecked
        Try
            ' Only user clicks reach SetChangedState; checks set during LoadData are filtered out
            ' by m_IgnoreClicks.
            If Not m_IgnoreClicks Then SetChangedState(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when either the feature-set lookup or the box lookup fails. A failed feature
    ''' lookup alone does not stop the list from being built; for example, feature lookup False and
    ''' box lookup True still fills the list but returns False.
    ''' </summary>
    Public Function LoadData() As Boolean
        Dim ReturnVal As Boolean
        Dim RetStat As Boolean
        Dim SavedIgnClick As Boolean
        Dim TempStr As String
        Dim BoxData As dbBox = Nothing
        Dim ListVals As List(Of Integer) = Nothing
        Dim ListVal As Integer
        Dim HasOption As Boolean
        Dim NewItem As ListViewItem
        Try
            RetStat = True
            ' The caller's flag is restored in Finally, so a call from Load keeps the guard raised
            ' and a call from Cancel returns it to False.
            SavedIgnClick = m_IgnoreClicks
            m_IgnoreClicks = True
            Me.Cursor = Cursors.WaitCursor
            ' Reset before the reads so a failed box lookup leaves device type -1, zero channels
            ' and the default version rather than values from an earlier device.
            m_DevType = -1
            m_NumChannels = 0
            m_VersObj = VersFuncs.DefaultVersion
            ' Cleared first so a failed load shows an empty list.
            lvOptions.Items.Clear()
            lvOptions.BeginUpdate()
            If Not dbAccess.Features_GetDeviceSet(m_FeatSet, m_MacNum, Nothing, False) Then
                RetStat = False
            End If
            If Not dbAccess.Boxes_GetItem(BoxData, m_MacNum) Then
                RetStat = False
            Else
                m_DevType = BoxData.DevType
                m_NumChannels = BoxData.Channels
                m_VersObj = BoxData.GetVersion
                ListVals = DEVINFO.GetHardwareOptions(m_MacNum, CType(m_DevType, DeviceEnums.DeviceTypes), m_FeatSet, m_VersObj, m_NumChannels)
                If (ListVals IsNot Nothing) AndAlso (ListVals.Count > 0) Then
                    For Each ListVal In ListVals
                        TempStr = ""
                        HasOption = False
                        ' Option ids outside these four cases leave TempStr empty and get no list
                        ' item; the Tag stores the id so SaveData can route each item to its save
                        ' helper.
                        Select Case ListVal
                            Case DeviceEnums.HW_Options.Flasher
                                TempStr = "Flasher"
                                ' Flasher presence comes from the box record's flasher count,
                                ' while the other three options each read their own enabled flag
                                ' from the database.
                                If BoxData.Flashers > 0 Then HasOption = True
                            Case DeviceEnums.HW_Options.Polycom
                                TempStr = "Polycom"
                                If dbAccess.Polycom_IsEnabled(m_MacNum) Then HasOption = True
                            Case DeviceEnums.HW_Options.Cistera
                                TempStr = "Cistera"
                                If dbAccess.Cistera_IsEnabled(m_MacNum) Then HasOption = True
                            Case DeviceEnums.HW_Options.SynApps
                                TempStr = "Revolution"
                                If dbAccess.SynAppsMain_IsEnabled(m_MacNum) Then HasOption = True
                        End Select
                        If TempStr.Length > 0 Then
                            NewItem = New ListViewItem(TempStr)
                            NewItem.Tag = ListVal
                            NewItem.Checked = HasOption
                            lvOptions.Items.Add(NewItem)
                        End If
                    Next
                End If
            End If
            ReturnVal = RetStat
            Return ReturnVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' EndUpdate pairs with BeginUpdate even after an exception, and the pending state is
            ' cleared because the checks now match stored data.
            lvOptions.EndUpdate()
            SetChangedState(False)
            Me.Cursor = Cursors.Default
            m_IgnoreClicks = SavedIgnClick
        End Try
    End Function

    ''' <summary>
    ''' When NotifyOnly is True this only checks: with edits pending it shows a message, sets
    ''' MsgShown and returns False without saving; with nothing pending it returns True. Otherwise
    ''' every item is saved inside one transaction, and nothing changes in the database unless all
    ''' of them succeed.
    ''' </summary>
    Public Function SaveData(ByVal NotifyOnly As Boolean, ByRef MsgShown As Boolean) As Boolean
        Dim ReturnVal As Boolean
        Dim RetStat As Boolean
        Dim ListItem As ListViewItem
        Dim ModID As Integer
        Dim ChkState As Boolean
        Dim RecsXtend As Boolean
        Dim SpecResult As Boolean
        Dim SomeXtended As Boolean
        Dim ModPresent As Boolean
        Dim TransStr As String = ""
        Try
            RetStat = True
            MsgShown = False
            RecsXtend = False
            SomeXtended = False
            Me.Cursor = Cursors.WaitCursor
            If m_InfoChanged Then
                If NotifyOnly Then
                    RetStat = False
                    MsgShown = True
                    MsgBox("Changes must be applied or canceled before continuing.", MsgBoxStyle.Exclamation, "Apply Option Changes")
                Else
                    If Len(m_MacNum) = 0 Then RetStat = False
                    If RetStat Then
                        If Not dbAccess.Transaction_Begin(TransStr) Then
                            RetStat = False
                        Else
                            For Each ListItem In lvOptions.Items
                                ' After a failed item the loop stops at the start of the next
                                ' pass, so no later options are written.
                                If Not RetStat Then Exit For
                                ModPresent = False
                                SpecResult = False
                                ModID = CInt(ListItem.Tag)
                                ChkState = ListItem.Checked
                                Select Case ModID
                                    Case DeviceEnums.HW_Options.Flasher
                                        If Not SaveFlasherOption(ChkState, SpecResult) Then RetStat = False
                                    Case DeviceEnums.HW_Options.Polycom
                                        If Not SavePolycomOption(ChkState, SpecResult) Then RetStat = False Else ModPresent = True
                                    Case DeviceEnums.HW_Options.Cistera
                                        If Not SaveCisteraOption(ChkState, SpecResult) Then RetStat = False Else ModPresent = True
                                    Case DeviceEnums.HW_Options.SynApps
                                        If Not SaveSynAppsOption(ChkState, SpecResult) Then RetStat = False Else ModPresent = True
                                End Select
                                ' Boxes_SetUpdateRequired runs at most once per save, because
                                ' RecsXtend latches after the first success. It runs only for a
                                ' Polycom, Cistera or SynApps change. Flasher leaves ModPresent
                                ' False, so a flasher change never marks the device as needing an
                                ' update.
                                If RetStat And ModPresent And SpecResult And Not RecsXtend Then
                                    If dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
                                        RecsXtend = True
                                    Else
                                        RetStat = False
                                    End If
                                End If
                                ' Set when any helper reports changed records, flasher included,
                                ' and later triggers a refresh of the main display.
                                If SpecResult Then SomeXtended = True
                            Next
                            ' Rolling back on any failure keeps earlier option writes in this pass
                            ' from persisting alone.
                            If Not RetStat Then
                                dbAccess.Transaction_Rollback()
                            Else
                                If Not dbAccess.Transaction_Commit() Then
                                    RetStat = False
                                Else
                                    ' The main form is told about the update flag and refreshed
                                    ' only after the commit succeeds, so it never shows changes
                                    ' that were rolled back.
                                    SetChangedState(False)
                                    If RecsXtend Then frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                                    If SomeXtended Then frmMaine.DefInstance.RefreshDisplay(False, False, False, True)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ReturnVal = RetStat
            Return ReturnVal
        Catch ex As Exception
            RetStat = False
            ' The exception path rolls back using the string filled by Transaction_Begin.
            dbAccess.Transaction_Rollback(TransStr)
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' A checked box maps to product type 1 and an unchecked box to 0; a default flasher record is
    ''' built with the device's flash style, and Flashers_SetOption reports through RecsChanged
    ''' whether records changed. ReturnVal starts False, so an exception returns False.
    ''' </summary>
    Private Function SaveFlasherOption(ByVal HasOption As Boolean, ByRef RecsChanged As Boolean) As Boolean
        Dim ReturnVal As Boolean
        Dim ProdType As Integer
        Dim FlashStyle As DeviceEnums.FlashStyles
        Dim DefFlasher As dbFlasher
        Try
            ReturnVal = False
            RecsChanged = False
            ProdType = If(HasOption, 1, 0)
            FlashStyle = DEVINFO(m_DevType).FlashStyle
            DefFlasher = New dbFlasher
            InitDefaults(DefFlasher, FlashStyle)
            DefFlasher.MacNum = m_MacNum
            ReturnVal = dbAccess.Flashers_SetOption(DefFlasher, ProdType, RecsChanged)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return ReturnVal
    End Function

    ''' <summary>
    ''' With an existing record, the flag is written only when it differs, so re-saving an unchanged
    ''' option leaves RecsChanged False and does not mark the device for update. With no record, a
    ''' default record carrying the flag is added even when unchecked; for example, unchecked with
    ''' no record adds a disabled record and sets RecsChanged True.
    ''' </summary>
    Private Function SavePolycomOption(ByVal HasOption As Boolean, ByRef RecsChanged As Boolean) As Boolean
        Dim ReturnVal As Boolean
        Dim PolyRec As dbPolycom = Nothing
        Dim NewPolyRec As dbPolycom
        Try
            ReturnVal = True
            RecsChanged = False
            If dbAccess.Polycom_GetItem(m_MacNum, PolyRec) Then
                If PolyRec.PolyEnabled <> HasOption Then
                    If dbAccess.Polycom_SetEnabled(m_MacNum, HasOption) Then
                        RecsChanged = True
                    Else
                        ReturnVal = False
                    End If
                End If
            Else
                NewPolyRec = New dbPolycom
                InitDefaults(NewPolyRec)
                NewPolyRec.MacNum = m_MacNum
                NewPolyRec.PolyEnabled = HasOption
                If dbAccess.Polycom_AddEdit(NewPolyRec) Then
                    RecsChanged = True
                Else
                    ReturnVal = False
                End If
            End If
        Catch ex As Exception
            ReturnVal = False
            Trace.WriteLine(ex.ToString)
        End Try
        Return ReturnVal
    End Function

    ''' <summary>
    ''' Follows the same pattern as SavePolycomOption: update the flag only when it differs, or add
    ''' a default record carrying the flag when none exists, reporting True in RecsChanged either
    ''' way a write happens.
    ''' </summary>
    Private Function SaveCisteraOption(ByVal HasOption As Boolean, ByRef RecsChanged As Boolean) As Boolean
        Dim ReturnVal As Boolean
        Dim CistRec As dbCistera = Nothing
        Dim NewCistRec As dbCistera
        Try
            ReturnVal = True
            RecsChanged = False
            If dbAccess.Cistera_GetItem(m_MacNum, CistRec) Then
                If CistRec.CistEnabled <> HasOption Then
                    If dbAccess.Cistera_SetEnabled(m_MacNum, HasOption) Then
                        RecsChanged = True
                    Else
                        ReturnVal = False
                    End If
                End If
            Else
                NewCistRec = New dbCistera
                InitDefaults(NewCistRec)
                NewCistRec.MacNum = m_MacNum
                NewCistRec.CistEnabled = HasOption
                If dbAccess.Cistera_AddEdit(NewCistRec) Then
                    RecsChanged = True
                Else
                    ReturnVal = False
                End If
            End If
        Catch ex As Exception
            ReturnVal = False
            Trace.WriteLine(ex.ToString)
        End Try
        Return ReturnVal
    End Function

    ''' <summary>
    ''' Same update-or-add pattern as the other record-backed options, using the main record's
    ''' enabled flag.
    ''' </summary>
    Private Function SaveSynAppsOption(ByVal HasOption As Boolean, ByRef RecsChanged As Boolean) As Boolean
        Dim ReturnVal As Boolean
        Dim SynAppsRec As dbSynAppsMain = Nothing
        Dim NewSynAppsRec As dbSynAppsMain
        Try
            ReturnVal = True
            RecsChanged = False
            If dbAccess.SynAppsMain_GetItem(m_MacNum, SynAppsRec) Then
                If SynAppsRec.SynAppsEnabled <> HasOption Then
                    If dbAccess.SynAppsMain_SetEnabled(m_MacNum, HasOption) Then
                        RecsChanged = True
                    Else
                        ReturnVal = False
                    End If
                End If
            Else
                NewSynAppsRec = New dbSynAppsMain
                InitDefaults(NewSynAppsRec)
                NewSynAppsRec.MacNum = m_MacNum
                NewSynAppsRec.SynAppsEnabled = HasOption
                If dbAccess.SynAppsMain_AddEdit(NewSynAppsRec) Then
                    RecsChanged = True
                Else
                    ReturnVal = False
                End If
            End If
        Catch ex As Exception
            ReturnVal = False
            Trace.WriteLine(ex.ToString)
        End Try
        Return ReturnVal
    End Function

    ''' <summary>
    ''' Keeps pending state consistent in one place: the main form's pending flag, Apply and Cancel
    ''' enabled only while edits are pending, Copy only while none are. If the main form call
    ''' throws, the buttons and m_InfoChanged are left as they were and False is returned.
    ''' </summary>
    Private Function SetChangedState(ByVal ChangedState As Boolean) As Boolean
        Dim ReturnVal As Boolean
        Try
            frmMaine.DefInstance.SetChangesPending(ChangedState)
            cmdApply.Enabled = ChangedState
            cmdCancel.Enabled = ChangedState
            cmdCopy.Enabled = Not ChangedState
            m_InfoChanged = ChangedState
            ReturnVal = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
        Return ReturnVal
    End Function

    ''' <summary>
    ''' Called from ScaleControl so the Apply and Cancel images follow the scaler's large or small
    ''' choice.
    ''' </summary>
    Private Sub SetupButtonImages()
        Try
            If (m_Scaler.UseLargeImages) Then
                cmdApply.Image = My.Resources.ApplyLarge
                cmdCancel.Image = My.Resources.CancelLarge
            Else
                cmdApply.Image = My.Resources.ApplySmall
                cmdCancel.Image = My.Resources.CancelSmall
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

End Class
