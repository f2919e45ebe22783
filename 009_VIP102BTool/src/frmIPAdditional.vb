Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' Lists the IP addresses an assignment passed over because ignored devices hold them, and lets
''' the user clear them from those devices so they can be assigned. ClearedIPS returns the
''' addresses cleared.
''' </summary>
Friend Class frmIPAdditional

    ''' <summary>
    ''' Stays Nothing until the caller sets IgnoredIPS; LoadAddresses then adds no rows and all
    ''' three action buttons stay disabled.
    ''' </summary>
    Private m_IgnoredIPS As List(Of String) = Nothing
    ''' <summary>
    ''' Created with the form and only added to by cmdClear_Click, so it holds every address cleared
    ''' during the form's life.
    ''' </summary>
    Private m_ClearedIPS As New HashSet(Of String)

    ''' <summary>
    ''' The addresses held by ignored devices. Set before the form is shown.
    ''' </summary>
    Public Property IgnoredIPS As List(Of String)
        Get
            Return m_IgnoredIPS
        End Get
        Set(ByVal value As List(Of String))
            m_IgnoredIPS = value
        End Set
    End Property

    ''' <summary>
    ''' The addresses cleared from the ignored devices; never Nothing.
    ''' </summary>
    Public ReadOnly Property ClearedIPS As HashSet(Of String)
        Get
            Return m_ClearedIPS
        End Get
    End Property

    ''' <summary>
    ''' Errors while loading are only traced, so the form still opens, possibly with an empty list.
    ''' </summary>
    Private Sub frmIPAdditional_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.BoxGray
            LoadAddresses()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one row per distinct address in m_IgnoredIPS, with a name column and a MAC column
    ''' looked up from the ignored devices in the database.
    ''' </summary>
    Private Sub LoadAddresses()
        Dim IgnoredBoxes As List(Of dbBox) = Nothing
        Dim Holders As New Dictionary(Of String, dbBox)

        Try
            lv1.BeginUpdate()
            lv1.Items.Clear()

            ' The ignored device that holds each address
            Dim Conds As New BoxConditions With {.UseScanState = True, .ScanState = ScanStates.StateIgnored, .IncludeIgnored = True}
            ' If the lookup fails, Holders stays empty and every row gets blank name and MAC
            ' columns.
            If dbAccess.Boxes_GetAll(IgnoredBoxes, Conds) Then
                For Each BoxRec As dbBox In IgnoredBoxes
                    ' When two ignored devices report the same address, the first one returned is
                    ' kept.
                    If Not Holders.ContainsKey(BoxRec.IPAddr) Then Holders.Add(BoxRec.IPAddr, BoxRec)
                Next
            End If

            If m_IgnoredIPS IsNot Nothing Then
                For Each IPAddr As String In m_IgnoredIPS
                    ' Rows are keyed by address, so an address listed twice in m_IgnoredIPS
                    ' produces only one row.
                    If lv1.Items.ContainsKey(IPAddr) Then Continue For
                    Dim LvItem As New ListViewItem(IPAddr)
                    ' The key doubles as the value cmdClear_Click passes to Boxes_ClearIgnoredIP
                    ' and records in ClearedIPS.
                    LvItem.Name = IPAddr
                    If Holders.ContainsKey(IPAddr) Then
                        ' A device with an empty name shows its MAC number in the name column as
                        ' well.
                        LvItem.SubItems.Add(If(Len(Holders(IPAddr).BoxName) = 0, Holders(IPAddr).MacNum, Holders(IPAddr).BoxName))
                        LvItem.SubItems.Add(Holders(IPAddr).MacNum)
                    Else
                        ' Two blank subitems keep the columns aligned for an address with no
                        ' matching ignored device.
                        LvItem.SubItems.Add("")
                        LvItem.SubItems.Add("")
                    End If
                    lv1.Items.Add(LvItem)
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' EndUpdate and SetButtonStates sit in Finally so the list redraws and the buttons
            ' match the row count even after an exception.
            lv1.EndUpdate()
            SetButtonStates()
        End Try
    End Sub

    Private Sub SetButtonStates()
        Try
            ' The buttons depend only on whether rows remain, so clearing the last row disables
            ' all three.
            Dim bEnable As Boolean = lv1.Items.Count > 0
            cmdAll.Enabled = bEnable
            cmdNone.Enabled = bEnable
            cmdClear.Enabled = bEnable
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click
        Try
            For Each LvItem As ListViewItem In lv1.Items
                LvItem.Checked = True
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click
        Try
            For Each LvItem As ListViewItem In lv1.Items
                LvItem.Checked = False
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the ignored devices off the ticked addresses. A cleared address leaves the list.
    ''' </summary>
    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        Dim AnyChecked As Boolean = False
        Dim AnyFailed As Boolean = False

        Try
            Me.Cursor = Cursors.WaitCursor
            ' Walking backwards keeps RemoveAt from shifting rows not yet visited; a forward loop
            ' would skip the row after each removed one.
            For i As Integer = lv1.Items.Count - 1 To 0 Step -1
                Dim LvItem As ListViewItem = lv1.Items(i)
                If LvItem.Checked Then
                    AnyChecked = True
                    ' Each address is cleared in its own call, so one failure leaves that row
                    ' ticked in the list while the other ticked rows are still processed.
                    If dbAccess.Boxes_ClearIgnoredIP(LvItem.Name) Then
                        m_ClearedIPS.Add(LvItem.Name)
                        lv1.Items.RemoveAt(i)
                    Else
                        AnyFailed = True
                    End If
                End If
            Next

            ' The no-selection warning takes precedence, so the failure message appears only when
            ' at least one row was ticked.
            If Not AnyChecked Then
                MsgBox("No IP addresses have been selected.", MsgBoxStyle.Exclamation, "Addresses Required")
            ElseIf AnyFailed Then
                MsgBox("Some IP addresses could not be cleared.", MsgBoxStyle.Exclamation, "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
            ' Runs after removals so the buttons are disabled once the list is empty.
            SetButtonStates()
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
