' Shows, for the device whose MAC is set through MacNum, the lockdown entries stored for it,
' keeping only the entries that can work on that device. MacNum must be set before the form loads,
' because the Load handler creates the column sorter and then calls LoadData. LoadData reads the
' lockdown records, box and list names, and the device's channel-size limits. It then filters the
' records, fills the list view and finally calls SetFormCaption to put the entry count in the
' title.
Imports VoipDataAccess
Imports VoipDeviceInfo

Friend Class frmLockdownList
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' MAC of the device being shown; LoadData reads it once at load time, so later changes have no
    ''' effect until data is reloaded.
    ''' </summary>
    Private m_MacNum As String
    Private m_ListSorter As clsListViewSorter

#Region " Form Resize Functions "

    ''' <summary>
    ''' Scales the list view's column widths by the same factor as the controls, so the columns keep
    ''' their proportions when the form is scaled.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try

            Call MyBase.ScaleControl(factor, specified)
            Call GuiScaler.ScaleListViewColumns(Me.lv1, factor)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Form Initialize/Unload Functions "

    Private Sub frmLockdownList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Me.Icon = My.Resources.BoxGray
            Me.lblMsg.ForeColor = WORK_COLOR
            m_ListSorter = New clsListViewSorter

            'Populate controls with data.
            Call LoadData()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Form Property Setter/Getter Functions "

    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal value As String)
            m_MacNum = value
        End Set
    End Property

#End Region

#Region " Form Button Click Functions "

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Listview Sort Functions "

    Private Sub lv1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lv1.ColumnClick
        Try
            ' The channel column gets two extra True arguments, while every other column passes a
            ' single False.
            If (e.Column = Me.chChannel.Index) Then
                Call m_ListSorter.SortOnColumnClick(Me.lv1, e.Column, True, True)
            Else
                Call m_ListSorter.SortOnColumnClick(Me.lv1, e.Column, False)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Form Data/Others Functions "

    ''' <summary>
    ''' Returns False if any database read fails or an exception occurs, but still shows whatever
    ''' entries were gathered before that point.
    ''' </summary>
    Private Function LoadData() As Boolean
        Dim sItemName As String = String.Empty
        Dim sItemMac As String
        Dim iItemIndex As Integer
        Dim sDialCode As String
        Dim bNoFunc As Boolean
        Dim bLoadOk As Boolean
        Dim iDevType As Integer
        Dim verVersion As Version
        Dim chanSizeInfo As ChannelSizeInfo = Nothing
        Dim dbBox As DataItems.dbBox = Nothing
        Dim lgMacs As HashSet(Of String) = Nothing
        Dim lgLockBoxes As HashSet(Of String) = Nothing
        Dim lockList As List(Of DataItems.dbLockdown) = Nothing

        Dim BoxNames As Dictionary(Of String, String) = Nothing
        Dim BoxListNames As Dictionary(Of String, String) = Nothing
        Dim oListItem As ListViewItem

        Try
            bLoadOk = True

            Call Me.lv1.BeginUpdate()
            Call Me.lv1.Items.Clear()
            ' Detaching the sorter keeps items in record order while they are added.
            Me.lv1.ListViewItemSorter = Nothing

            ' If the records cannot be read, the list stays empty; an empty record list skips
            ' every other lookup.
            If (Not dbAccess.Lockdown_GetRecs(m_MacNum, lockList)) Then
                bLoadOk = False

            ElseIf (lockList.Count > 0) Then

                ' A failed name lookup only marks the load as failed; an empty dictionary is
                ' substituted below, so entries fall back to showing their MAC.
                If (Not dbAccess.Boxes_GetAllNames(BoxNames)) Then
                    bLoadOk = False
                End If

                If (Not dbAccess.BoxList_GetAllNames(m_MacNum, BoxListNames)) Then
                    bLoadOk = False
                End If

                If (BoxNames Is Nothing) Then BoxNames = New Dictionary(Of String, String)
                If (BoxListNames Is Nothing) Then BoxListNames = New Dictionary(Of String, String)

                ' If the box record cannot be read, chanSizeInfo stays Nothing and no channel-size
                ' filtering is done.
                If (Not dbAccess.Boxes_GetItem(dbBox, m_MacNum)) Then
                    bLoadOk = False
                Else
                    iDevType = dbBox.DevType
                    verVersion = dbBox.GetVersion
                    chanSizeInfo = DEVINFO(iDevType).GetChannelSizeInfo(verVersion)

                    ' Only devices without large-channel support need the two MAC sets; entries
                    ' whose MAC is in either set are hidden below.
                    If (Not chanSizeInfo.AllowLarge) Then
                        If (Not dbAccess.Boxes_GetLargeChannelMacs(m_MacNum, chanSizeInfo.ChannelSize, lgMacs)) Then
                            bLoadOk = False
                        End If
                        If (Not dbAccess.Lockdown_GetLargeChannelBoxes(m_MacNum, chanSizeInfo.ChannelSize, lgLockBoxes)) Then
                            bLoadOk = False
                        End If
                    End If
                End If

                For Each LockItem As DataItems.dbLockdown In lockList
                    bNoFunc = False
                    sItemName = String.Empty
                    sItemMac = LockItem.ItemMac
                    iItemIndex = LockItem.ItemIndex
                    sDialCode = LockItem.DialCode

                    ' An entry is hidden when it has no dial code. On a device without
                    ' large-channel support, it is also hidden when its zero-based index reaches
                    ' ChannelSize or its MAC is in a large-channel set. For example, with
                    ' ChannelSize 8, index 7 shows as channel 8, but index 8 is hidden.
                    If (String.IsNullOrWhiteSpace(sDialCode)) Then
                        bNoFunc = True

                    ElseIf (chanSizeInfo IsNot Nothing) Then
                        If (Not chanSizeInfo.AllowLarge) Then
                            If (iItemIndex >= chanSizeInfo.ChannelSize) Then
                                bNoFunc = True
                            ElseIf (lgMacs IsNot Nothing) AndAlso (lgMacs.Contains(sItemMac)) Then
                                bNoFunc = True
                            ElseIf (lgLockBoxes IsNot Nothing) AndAlso (lgLockBoxes.Contains(sItemMac)) Then
                                bNoFunc = True
                            End If
                        End If
                    End If

                    If (bNoFunc = False) Then
                        ' Name priority is box name, then list name, then the MAC itself when both
                        ' are missing or blank.
                        If (BoxNames.ContainsKey(sItemMac) = True) Then
                            sItemName = BoxNames.Item(sItemMac)
                        ElseIf (BoxListNames.ContainsKey(sItemMac) = True) Then
                            sItemName = BoxListNames.Item(sItemMac)
                        End If

                        If (String.IsNullOrWhiteSpace(sItemName) = True) Then
                            sItemName = sItemMac
                        End If

                        oListItem = New ListViewItem(sItemName)
                        oListItem.SubItems.Add(sItemMac)
                        ' The channel is shown one-based, but the zero-based index goes into that
                        ' subitem's Tag. The subitems must be added in column order (name, MAC,
                        ' channel, code) for chChannel.Index to hit this subitem.
                        oListItem.SubItems.Add(CStr(iItemIndex + 1))
                        oListItem.SubItems(Me.chChannel.Index).Tag = iItemIndex
                        oListItem.SubItems.Add(sDialCode)
                        lv1.Items.Add(oListItem)
                    End If
                Next
            End If

            ' A width of -2 makes the last column fill the remaining header width.
            Me.lv1.Columns.Item(Me.chCode.Index).Width = -2 ' Resize to fill header

        Catch ex As Exception
            bLoadOk = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' EndUpdate in Finally matches BeginUpdate even after an error, and the caption always
            ' reflects whatever items were added.
            Call Me.lv1.EndUpdate()
            Call SetFormCaption()
        End Try

        Return bLoadOk
    End Function

    Private Sub SetFormCaption()
        Dim sCaption As String = ""
        Dim iItemCt As Integer

        Try

            sCaption = "Lockdown Confirmation"

            ' Add the entry count to the form caption
            iItemCt = Me.lv1.Items.Count
            ' For example, 0 items leaves the plain title, 1 item adds "- ( 1 entry )", and 5
            ' items add "- ( 5 entries )".
            If (iItemCt > 0) Then
                If (iItemCt = 1) Then
                    sCaption &= " - ( 1 entry )"
                Else
                    sCaption &= " - ( " & CStr(iItemCt) & " entries )"
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Set in Finally so the title is applied even if counting fails.
            Me.Text = sCaption
        End Try
    End Sub

#End Region

End Class
