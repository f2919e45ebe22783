' Shows a dialog that lists the machine's network interfaces, pre-selects the one reported as
' current, and on OK saves the chosen interface's ID to the registry. Load and Refresh both
' rebuild the list through FillInterfaceList. ScaleControl records each scale factor in m_Scaler,
' which SetupButtonImages then reads to pick the Refresh image size. Every handler catches and
' traces exceptions, so a failure leaves the dialog open instead of crashing.
Imports Nortavio.Common
Imports System.Net

Partial Friend Class frmNetworkInterface
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the accumulated scale factor across ScaleControl calls; SetupButtonImages reads its
    ''' UseLargeImages flag.
    ''' </summary>
    Private m_Scaler As GuiScaler = New GuiScaler

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


    '-------------------------------------------------------------------------------
    ' SUBROUTINE: ScaleControl()
    ' DESCRIPTION: This procedure is invoked when the .NET framework scales a form.
    '-------------------------------------------------------------------------------
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)

            ' Must run before SetupButtonImages so the image choice reflects the factor just
            ' applied.
            m_Scaler.AdjustCurrentFactor(factor)

            ' setup new button images based on current scale factor
            Me.SetupButtonImages()

            ' Column widths are not scaled with the fonts by default, so they are resized by the
            ' same factor here.
            GuiScaler.ScaleListViewColumns(lv1, factor)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub


    Private Sub frmNetworkInterface_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.Network

            Me.FillInterfaceList()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub


    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Setting DialogResult on a modal form closes it and returns this value to the caller.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub


    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        Try
            Me.FillInterfaceList()
            Me.lv1.Focus()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub


    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim strServerID As String = ""

        Try
            'if there are no interfaces listed, then force a Cancel
            If (lv1.Items.Count = 0) Then
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Return
            End If

            'first need to get the ID of the item in the list view
            If (lv1.SelectedItems.Count > 0) Then
                ' Name holds the interface ID set in FillInterfaceList, so the ID is saved rather
                ' than the visible description.
                strServerID = lv1.SelectedItems(0).Name
            End If

            ' Also catches a selected item whose ID is empty; Exit Sub leaves DialogResult unset,
            ' so the dialog stays open.
            If (Len(strServerID) = 0) Then
                MsgBox("Please select the Network Interface that should be used.", _
                 MsgBoxStyle.Exclamation, "Interface Required")

                Exit Sub
            End If

            'save to registry so it can be loaded the next time the program is launched
            Call modRegSettings.SaveStringToReg(REG_KEY_NETWORK_INTERFACE, strServerID)
            ' Set only after the save succeeds; if the save throws, the catch traces it and the
            ' dialog does not close.
            Me.DialogResult = Windows.Forms.DialogResult.OK

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub


    Private Function FillInterfaceList() As Boolean
        Dim sTemp As String
        Dim clsNet As clsNetInterface
        Dim clsCur As clsNetInterface
        Dim itmX As System.Windows.Forms.ListViewItem
        Dim interfaces As List(Of clsNetInterface) = New List(Of clsNetInterface)

        Try
            ' Paired with EndUpdate in the Finally block, so the list repaints even if building it
            ' fails.
            lv1.BeginUpdate()
            lv1.Items.Clear()

            'first need to get all the network interfaces
            interfaces = clsNetInterface.GetAllInterfaces()
            'get the current interface
            clsCur = clsNetInterface.GetCurrentInterface()

            For Each clsNet In interfaces
                sTemp = String.Empty
                ' SubItems are added in column order: description, type, IP address, status.
                itmX = New System.Windows.Forms.ListViewItem(clsNet.MainDesc)
                itmX.Name = clsNet.ID

                itmX.SubItems.Add(clsNet.TypeDesc)

                ' The address is left blank when it is Nothing or is the IPAddress.Any instance
                ' itself, since IsNot compares references.
                If Not IsNothing(clsNet.IPAddr) AndAlso clsNet.IPAddr IsNot IPAddress.Any Then
                    sTemp = clsNet.IPAddr.ToString
                End If
                itmX.SubItems.Add(sTemp)

                itmX.SubItems.Add(clsNet.StatusDesc)

                ' StrComp uses a case-sensitive binary comparison, so IDs must match exactly to be
                ' pre-selected.
                If Not IsNothing(clsCur) AndAlso (StrComp(clsCur.ID, clsNet.ID) = 0) Then
                    'select the 'current' interface
                    itmX.Selected = True
                End If

                lv1.Items.Add(itmX)
            Next

            ' A width of -2 sizes the last column to its header and lets it fill the remaining
            ' width.
            colStatus.Width = -2

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ' The callers here ignore this result, so a failure shows only as a partial or empty
            ' list.
            Return False

        Finally
            'allow the listview to be updated
            lv1.EndUpdate()
        End Try
    End Function

    Private Sub SetupButtonImages()
        Try
            ' The flag comes from the factor gathered in ScaleControl, so Load-time scaling
            ' decides the initial image.
            If m_Scaler.UseLargeImages Then
                cmdRefresh.Image = My.Resources.VertRefreshLarge
            Else
                cmdRefresh.Image = My.Resources.VertRefreshSmall
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

End Class
