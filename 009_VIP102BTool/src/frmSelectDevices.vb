' Shows a checklist of devices and lets the user pick, by MAC, which ones a scan, update or reset
' should act on. The caller sets SelectType, and optionally SelectedMacs to pre-check entries,
' before showing the form. On Load, LoadDevices queries boxes whose state suits that operation and
' fills lv1. Continue collects the checked MACs into a fresh set, sets DoContinue and closes. The
' caller then reads DoContinue and SelectedMacs.
Option Explicit On

Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo.DeviceEnums

Friend Class frmSelectDevices
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each value picks both the window title in Load and the state condition LoadDevices passes to
    ''' the box query.
    ''' </summary>
    Public Enum SelectTypes
        Scan = 1
        Update = 2
        Reset = 3
    End Enum

    Private m_SelectType As SelectTypes
    ''' <summary>
    ''' Stays False unless Continue closes the form with at least one device checked.
    ''' </summary>
    Private m_DoContinue As Boolean = False
    ''' <summary>
    ''' Read on load to pre-check matching rows, then replaced by the checked set when Continue
    ''' succeeds; entries are MAC strings taken from item Names.
    ''' </summary>
    Private m_SelectedMacs As HashSet(Of String)

    Private ListSorter As clsListViewSorter

    ''' <summary>
    ''' Column widths of lv1 are scaled by the same factor as the form, so they keep their
    ''' proportions at other DPI settings.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            GuiScaler.ScaleListViewColumns(lv1, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmSelectDevices_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Reset on every load, so closing through the title bar or Cancel reports no continue.
            m_DoContinue = False
            Me.Icon = My.Resources.BoxGray

            ListSorter = New clsListViewSorter

            ' Both LoadDevices and the title switch read m_SelectType, so SelectType must be
            ' assigned before the form is shown.
            Call LoadDevices()

            Select Case m_SelectType
                Case SelectTypes.Scan : Me.Text = "Scan Devices"

                Case SelectTypes.Update : Me.Text = "Update Devices"

                Case SelectTypes.Reset : Me.Text = "Reset Devices"

                Case Else : Me.Text = "Select Devices"

            End Select

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public ReadOnly Property DoContinue() As Boolean
        Get
            Return m_DoContinue
        End Get
    End Property

    Public Property SelectedMacs() As HashSet(Of String)
        Get
            Return m_SelectedMacs
        End Get
        Set(ByVal value As HashSet(Of String))
            m_SelectedMacs = value
        End Set
    End Property

    Public Property SelectType() As SelectTypes
        Get
            Return m_SelectType
        End Get
        Set(ByVal value As SelectTypes)
            m_SelectType = value
        End Set
    End Property

    Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click
        Try
            For Each LvItem As ListViewItem In lv1.Items
                LvItem.Checked = True
            Next LvItem
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click
        Try
            For Each LvItem As ListViewItem In lv1.Items
                LvItem.Checked = False
            Next LvItem
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            m_DoContinue = False
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' A new set is built rather than editing the one supplied, so the caller's set changes only
    ''' when the user confirms; with nothing checked the form stays open and DoContinue is
    ''' untouched.
    ''' </summary>
    Private Sub cmdContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdContinue.Click
        Try
            Dim SelectedMacs As New HashSet(Of String)
            Dim sMac As String

            For Each LvItem As ListViewItem In lv1.Items
                If LvItem.Checked Then
                    sMac = LvItem.Name
                    SelectedMacs.Add(sMac)
                End If
            Next

            If (SelectedMacs.Count = 0) Then

                MsgBox("No devices have been selected for communications.", MsgBoxStyle.Exclamation, "Devices Required")

            Else
                m_SelectedMacs = SelectedMacs
                m_DoContinue = True
                Me.Close()
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lv1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lv1.ColumnClick
        Try
            ' The address column gets extra arguments because its subitems are IP strings, and
            ' each one's Tag holds the BuildIPSeq value set in LoadDevices; other columns use the
            ' default call.
            If e.Column = chAddr.Index Then
                ListSorter.SortOnColumnClick(lv1, e.Column, False, True)
            Else
                ListSorter.SortOnColumnClick(lv1, e.Column)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the box query ran and succeeded, even if it gave no rows; it returns False
    ''' for an unrecognised SelectType, a failed query or an exception. Button states are refreshed
    ''' in every case.
    ''' </summary>
    Private Function LoadDevices() As Boolean
        Dim bRet As Boolean = False
        Dim n As Integer
        Dim sDevMac As String
        Dim sIPAddr As String
        Dim sIPSeq As String
        Dim dbList As List(Of dbBox) = Nothing
        Dim DevTypes As Dictionary(Of Integer, dbDevType) = Nothing
        Dim cond As BoxConditions
        Dim bInclude As Boolean
        Dim DevTypeStr As String
        Dim DevType As Integer
        Dim NameStr As String
        Dim NoCriteria As Boolean = False
        Dim LvItem As ListViewItem

        Try
            lv1.BeginUpdate()
            ' The sorter is detached so rows are added in query order without re-sorting; the user
            ' sorts again by clicking a header.
            lv1.ListViewItemSorter = Nothing

            lv1.Items.Clear()

            cond = New BoxConditions
            ' Sample boxes are excluded for every operation.
            cond.ExcludeSample = True

            ' Determine the selection conditions
            Select Case m_SelectType
                Case SelectTypes.Scan : cond.StateCondition = StateConditionTypes.StateForSelectScan

                Case SelectTypes.Update : cond.StateCondition = StateConditionTypes.StateForUpdate

                Case SelectTypes.Reset : cond.StateCondition = StateConditionTypes.StateForReset

                Case Else
                    NoCriteria = True

            End Select

            ' AndAlso short-circuits, so with NoCriteria no query runs, the list stays empty and
            ' SetButtonStates disables the buttons.
            If Not NoCriteria AndAlso dbAccess.Boxes_GetAll(dbList, cond) Then

                If dbList.Count > 0 Then
                    ' Get the device types table
                    dbAccess.DevTypes_GetAll(DevTypes)

                    For n = 0 To dbList.Count - 1

                        bInclude = True

                        ' Don't allow bad passwords unless the option is set to show bad passwords
                        If PASS_TRACK.HideBadPasswd AndAlso dbList(n).ScanState = ScanStates.StateBadPasswd Then
                            bInclude = False
                        End If

                        If bInclude Then

                            DevTypeStr = ""

                            sDevMac = dbList(n).MacNum
                            DevType = dbList(n).DevType

                            ' If the type table failed to load or lacks this type, the type column
                            ' stays blank instead of throwing.
                            If DevTypes IsNot Nothing AndAlso DevTypes.ContainsKey(DevType) Then

                                DevTypeStr = DevTypes.Item(DevType).Description

                                ' Extend the device type description
                                DevTypeStr = DEVINFO.BuildDevTypeDesc(DevTypeStr, DevType, dbList(n).OneWayFlag)

                            End If


                            NameStr = dbList(n).BoxName

                            ' Unnamed devices show their MAC, so no row has empty text.
                            If Len(NameStr) = 0 Then NameStr = sDevMac

                            sIPAddr = dbList(n).IPAddr
                            ' The sequence key is built from the raw address before an undefined
                            ' address is blanked, so every row still gets a Tag.
                            sIPSeq = VoipDeviceInfo.DeviceSupport.BuildIPSeq(sIPAddr)

                            If Not VoipDeviceInfo.DeviceSupport.IsDefinedAddress(sIPAddr) Then
                                sIPAddr = ""
                            End If

                            LvItem = New ListViewItem(NameStr)
                            ' The item Name holds the MAC and is the key cmdContinue_Click reads
                            ' back.
                            LvItem.Name = sDevMac
                            LvItem.SubItems.Add(sDevMac)

                            LvItem.SubItems.Add(sIPAddr)
                            ' Subitem indexes match column indexes because subitem 0 is the item
                            ' text. This relies on the columns being ordered name, MAC, address,
                            ' type, as added here.
                            LvItem.SubItems.Item(chAddr.Index).Tag = sIPSeq

                            LvItem.SubItems.Add(DevTypeStr)

                            ' A MAC the caller passed in comes back pre-checked; MACs not in the
                            ' loaded list are ignored.
                            If m_SelectedMacs IsNot Nothing AndAlso m_SelectedMacs.Contains(sDevMac) Then
                                LvItem.Checked = True
                            End If

                            lv1.Items.Add(LvItem)

                        End If

                    Next n

                End If

                bRet = True

            End If

            ' A width of -2 asks the ListView to auto-size the type column to fit its header.
            lv1.Columns(chType.Index).Width = -2


        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            lv1.EndUpdate()

            ' Runs in Finally so the buttons match the list even after an exception.
            Call SetButtonStates()

        End Try

        Return bRet

    End Function

    Private Sub SetButtonStates()
        Try
            ' All, None and Continue are enabled only when there is at least one row to check.
            Dim bEnable As Boolean = lv1.Items.Count > 0

            cmdAll.Enabled = bEnable
            cmdNone.Enabled = bEnable
            cmdContinue.Enabled = bEnable

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
