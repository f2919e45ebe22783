Imports System.Windows.Forms
Imports System.Collections.Generic
Imports Nortavio.Common

''' <summary>
''' Modal picker that lists free addresses in a subnet's defined ranges a page at a time; the caller
''' sets SubnetID (and optionally InitStartValue) and then reads SelectedIP.
''' </summary>
Friend Class frmIPAvailable
 
    'This dialog can display a maximum of 255 addresses.  The user must
    'use the Navigation buttons to display more addresses.
    Private Const MAX_LIST_ITEMS As Integer = 255
    'A scaler to adjust controls and bring across the current factor to any 
    'new forms.
    Private m_Scaler As New GuiScaler

    'When the list contains available addresses, these values indicate the first and
    'last addresses which are displayed.
    Private m_FirstValue As UInt32
    ''' <summary>
    ''' Both values stay 0 while the list is empty; the Next and Previous handlers depend on that to
    ''' avoid stepping from an empty page.
    ''' </summary>
    Private m_LastValue As UInt32

    'This flad indicates if the subnet has enough addresses to warrent 
    'use of the navigation buttons
    Private m_NeedsNavigation As Boolean

    'The subnet used for storing the subnet ranges and total number of addresses
    Private m_SubnetRec As VoipDataAccess.DataItems.dbSubnet = Nothing

    'A collection of IP addresses in the current subnet which are already in use.
    'This is stored as a string Ex: "192.168.1.100"
    Private m_UsedIPS As HashSet(Of String) = Nothing

    'SubnetID must be set before showing this dialog
    Public Property SubnetID As Integer = 0

    'By default, the first address available will be the first value in the subnet's 
    'address range.  InitStartValue can be set before showing this form
    'to force the dialog to default to a certain first address in the list.
    'If set to zero to default functionality will be used.
    'Note: If the start value is beyond the visible range, the start value
    'will still be used as the starting position.  Ex: If subnet ranges 1-50, 101-150;
    'and start value is set to 60, then the list will be populated at 101; the first
    'available address after 60.
    Public Property InitStartValue As UInt32 = 0

    'A selected ip address will be returned in form of a string if the user selects
    'OK.  If the user selects a button, or if there is an error, we return empty string
    Public Property SelectedIP As String = String.Empty


    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            ' The factor must be recorded before SetupButtonImages runs, because the image size is
            ' chosen from the scaler's current factor.
            m_Scaler.AdjustCurrentFactor(factor) 
            SetupButtonImages()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmIPAvailable_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.BoxGray
            LoadData()
            SetupForNavigation()
            ' A start value is only honoured when the navigation buttons are shown; otherwise the
            ' whole defined range fits on one page from the start.
            If InitStartValue > 0 And m_NeedsNavigation Then
                FillList(InitStartValue, False)
            Else
                FillList(0, False)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmIPAvailable_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        Try
            ClearData()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        Try
            SelectedIP = String.Empty
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click
        Try
            If lv1.SelectedItems.Count = 1 Then
                ' Name holds the dotted address string, so it can be returned without converting
                ' the Tag value.
                SelectedIP = lv1.SelectedItems(0).Name
            Else
                SelectedIP = String.Empty
            End If
            ' OK with no selection still closes with DialogResult.OK, so callers must check
            ' SelectedIP for an empty string.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdFirst_Click(sender As System.Object, e As System.EventArgs) Handles cmdFirst.Click
        Try
            If RangeDataAvailable() Then
                'At some point the list was filled with some available values.
                'Call FillList with a startValue of zero.  This will cause the
                'forst available address to be at the start of the range.
                'Note: This is different than the default functionality which
                'will display the first available address based on what the
                'InitStartValue was
                FillList(0, False)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdPrevious_Click(sender As System.Object, e As System.EventArgs) Handles cmdPrevious.Click
        Try
            If RangeDataAvailable() Then
                'Make sure first value in list is not the first value in the 
                'subnet range.  If it is, just call FillList with a startValue of zero
                'This will cause the list to be initialized starting at the first
                'value in the range.
                If m_FirstValue <= 1 Then
                    FillList(0, False)
                Else
                    ' A reverse fill from just below the current first address makes the new page
                    ' end right before the current one.
                    Dim PreviousStart As UInt32 = m_FirstValue - 1
                    FillList(PreviousStart, True)
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdNext_Click(sender As System.Object, e As System.EventArgs) Handles cmdNext.Click
        Try
            If RangeDataAvailable() Then
                ' Zero means the list is empty, and MaxValue + 1 would overflow, so neither can
                ' start a next page.
                If m_LastValue > 0 And m_LastValue < UInt32.MaxValue Then
                    Dim NextStart As UInt32 = m_LastValue + 1
                    FillList(NextStart, False)
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdLast_Click(sender As System.Object, e As System.EventArgs) Handles cmdLast.Click
        Try
            If RangeDataAvailable() Then
                ' A reverse fill from the broadcast value makes the page end at the highest
                ' defined address.
                FillList(m_SubnetRec.BroadcastValue, True)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub ClearData()
        Try
            'If we allocated the subnet ranges, then free it
            If m_SubnetRec IsNot Nothing Then
                m_SubnetRec = Nothing
            End If

            If m_UsedIPS IsNot Nothing Then
                m_UsedIPS.Clear()
                m_UsedIPS = Nothing
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Function FillList(ByVal StartValue As UInt32, ByVal InReverse As Boolean) As Boolean
        Try
            'Initialize first and last tracking values.
            FillList = True
            ' These are reset first so an early exit or a failed fill leaves them at 0 unless
            ' items remain in the list.
            m_FirstValue = 0
            m_LastValue = 0


            'If we don't have ranges loaded, then just clear the list.
            'If we didn't get the used ips, then clear the list
            lv1.BeginUpdate()
            ' A reverse fill can take a second, forward pass when it reaches the start of the
            ' ranges before the page is full.
            Dim maxPasses As Integer = If(InReverse, 2, 1)
            If RangeDataAvailable() = False Or m_UsedIPS Is Nothing Then
                lv1.Items.Clear()
                Exit Function
            End If

            Try
                'Use ranges to cycle through each available ip address
                'remember that each pass begins at zero and requires
                'the first few addresses to be exculded based on
                'the given start value.
                Dim pass As Integer
                Dim newValue As UInt32
                Dim newIP As String
                Dim finished As Boolean
                Dim addedToList As Boolean = False

                For pass = 1 To maxPasses
                    'If we just did pass 1 for a reverse list,
                    'then start the count by finding the first item in the list
                    'Initialize finished to false.
                    finished = False

                    If InReverse Then
                        m_SubnetRec.BeginReverseEnum(StartValue)
                    Else
                        m_SubnetRec.BeginRangeEnum(StartValue)
                    End If

                    Do While Not finished
                        If m_SubnetRec.DoneRangeEnum Then
                            finished = True
                        Else
                            If InReverse Then
                                newValue = m_SubnetRec.GetPreviousRangeValue
                            Else
                                newValue = m_SubnetRec.GetNextRangeValue
                            End If
                            ' Zero is the end-of-enumeration marker, so address 0 can never be
                            ' listed.
                            If newValue = 0 Then
                                'We ran out of values, or reached
                                'the begining or end of the passed start value.
                                'Initialize finished to true
                                finished = True
                            Else
                                'Convert newvalue to a string and determine if this address is already being used.
                                'If not, then this is an open address which should be displayed.
                                newIP = IPSupport.UInt32ToIPString(newValue)
                                ' Used addresses are matched as strings, so entries must use the
                                ' same dotted form that UInt32ToIPString produces, or a used
                                ' address will show as free.
                                If m_UsedIPS.Contains(newIP) = False Then

                                    'Add as list item
                                    Dim newItem As System.Windows.Forms.ListViewItem
                                    newItem = New System.Windows.Forms.ListViewItem(newIP)
                                    newItem.Name = newIP

                                    'Save the u-int32 value for this ip address in the
                                    'tag of each listview item.
                                    newItem.Tag = newValue

                                    'Track first and last added addresses
                                    If pass = 1 And addedToList = False Then
                                        'Newly filling the list.  If we have any stale
                                        'items in the list, then clear it.
                                        lv1.Items.Clear()
                                    End If

                                    If InReverse = True Then
                                        ' Reverse values arrive from high to low, so inserting at
                                        ' the top keeps the list ascending.
                                        lv1.Items.Insert(0, newItem)
                                    Else
                                        lv1.Items.Add(newItem)
                                    End If

                                    addedToList = True

                                    'If we added the max number of
                                    'items, then set finished to true
                                    If lv1.Items.Count >= MAX_LIST_ITEMS Then
                                        finished = True

                                    End If

                                End If
                            End If
                        End If

                    Loop

                    If InReverse And pass = 1 Then
                        'We used reverse order to fill the 
                        'first portion of the list.  Now,
                        'We need to use forward order until
                        'the list is filled.

                        If Not m_SubnetRec.DoneRangeEnum Or lv1.Items.Count >= MAX_LIST_ITEMS Then
                            'The list was filled before reaching the first value in the ranges.
                            Exit For
                        Else
                            'If there are no items in the list, then 
                            'restart list at the first value
                            If lv1.Items.Count = 0 Then
                                StartValue = 0
                                InReverse = False
                            Else
                                Dim lastAdded As UInt32
                                ' Items were inserted at the top, so the last item is the highest
                                ' address found, the one nearest the start value. Ex: the first
                                ' shown address is 10, Previous fills 9 down to 1, and then the
                                ' forward pass resumes at 10 until 255 items are listed (assuming
                                ' none are used).
                                lastAdded = lv1.Items.Item(lv1.Items.Count - 1).Tag

                                'If the last item added was the last possible value,
                                'then the list is full and can not add any more items
                                If lastAdded = UInt32.MaxValue Then
                                    'Last value in the subnet.
                                    Exit For
                                Else
                                    'Set the start value to the next value, then toggle
                                    'reverse to false.
                                    StartValue = lastAdded + 1
                                    InReverse = False
                                End If
                            End If

                        End If

                    End If

                Next
            Catch ex As Exception
                FillList = False
                Trace.WriteLine(ex.ToString)
            End Try


            'Track the first and last values displayed
            If lv1.Items.Count > 0 Then
                m_FirstValue = lv1.Items(0).Tag
                m_LastValue = lv1.Items(lv1.Items.Count - 1).Tag
            End If

        Catch ex As Exception
            FillList = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' EndUpdate runs here so it also pairs with BeginUpdate on the early Exit Function.
            ' The first shown address is remembered so that a later Load starts on this page, and
            ' a fill from zero resets it to the default.
            lv1.EndUpdate()
            'When we come back to this dialog,
            'Start the first value of the current list.
            InitStartValue = If(StartValue = 0, 0, m_FirstValue)

        End Try
    End Function

    Private Function LoadData() As Boolean
        Dim ips As List(Of VoipDataAccess.DataItems.dbIPRange) = Nothing

        Try
            LoadData = True
            ' Clearing first keeps data from an earlier subnet from surviving into this load.
            ClearData()

            lblSubnet.Text = String.Empty
            If SubnetID > 0 Then
                'Get the subnet record for current subnet
                If dbAccess.Subnets_GetItem(m_SubnetRec, SubnetID) = False Then
                    LoadData = False
                Else
                    'Compute the ranges and total number of addresses
                    lblSubnet.Text = m_SubnetRec.ToString()
                    If m_SubnetRec.ComputeAddressValues = False Then
                        LoadData = False
                    Else
                        'Get the current address ranges
                        If dbAccess.IPRanges_GetAll(SubnetID, ips) = False Then
                            LoadData = False
                        Else
                            ' No ranges is not an error. LoadData stays True, but the used-address
                            ' set stays unloaded, so FillList only clears the list.
                            If ips Is Nothing OrElse ips.Count <= 0 Then
                                'No ip address ranges defined for this subnet.
                            Else
                                m_SubnetRec.DefinedRanges = ips

                                'Get all used ips in the current subnet which
                                'are not auto assigned.  We must fill the list with available ips
                                If dbAccess.Devices_GetAllUsedIP(m_UsedIPS) = False Then
                                    LoadData = False
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            LoadData = False
            Trace.WriteLine(ex.ToString)
        Finally
            ' On any failure, clearing makes RangeDataAvailable return False, so navigation does
            ' nothing and FillList shows an empty list.
            If LoadData = False Then
                ClearData()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns False by default when the record is missing or the check throws.
    ''' </summary>
    Private Function RangeDataAvailable() As Boolean
        Try
            If m_SubnetRec IsNot Nothing Then
                If m_SubnetRec.HasDefinedRanges Then
                    RangeDataAvailable = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    Private Sub SetupButtonImages()
        Try
            If m_Scaler.UseLargeImages Then
                cmdFirst.Image = My.Resources.NavFirstLarge
                cmdLast.Image = My.Resources.NavLastLarge
                cmdNext.Image = My.Resources.NavNextLarge
                cmdPrevious.Image = My.Resources.NavPreviousLarge
            Else
                cmdFirst.Image = My.Resources.NavFirstSmall
                cmdLast.Image = My.Resources.NavLastSmall
                cmdNext.Image = My.Resources.NavNextSmall
                cmdPrevious.Image = My.Resources.NavPreviousSmall
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    
    Private Sub SetupForNavigation()
        Try
            m_NeedsNavigation = False
            'Subnet needs navigation if there are more than 255 addresses
            If RangeDataAvailable() Then
                ' Both counts must exceed one page. Ex: a subnet with 256 total addresses but only
                ' 100 in defined ranges gets no navigation.
                If m_SubnetRec.TotalNumAddresses > MAX_LIST_ITEMS Then
                    If m_SubnetRec.TotalDefinedAddresses > MAX_LIST_ITEMS Then
                        m_NeedsNavigation = True
                    End If
                End If
            End If

            If m_NeedsNavigation = False Then
                ' Without navigation a start value is never used, so it is reset to the default.
                InitStartValue = 0
            End If

            cmdFirst.Visible = m_NeedsNavigation
            cmdPrevious.Visible = m_NeedsNavigation
            cmdNext.Visible = m_NeedsNavigation
            cmdLast.Visible = m_NeedsNavigation

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    
End Class
