#Region " Option Statements "

Option Explicit On 
Option Strict On

#End Region

#Region " gfDTMF Import"

Imports VoIPDataAccess.DataItems

#End Region

Friend Class frmIPConflicts
    Inherits Form

    Public Sub New()
        ' --- VB Designer Support Function ---
        InitializeComponent()
    End Sub

#Region " Public Declarations "

    Public ShowIPError As Boolean = False
    ''' <summary>
    ''' Must be assigned before the form loads. If it is Nothing, the exception is only traced and
    ''' the list stays empty.
    ''' </summary>
    Public IPConflicts As List(Of dbIPItem)

#End Region

#Region " Private Declarations "

    Private Const DevCol As Integer = 0
    Private Const IPCol As Integer = 1

#End Region

#Region " Private Variables "

    Private ListSorter As clsListViewSorter

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Base scaling runs first, so the column widths are fitted to the ListView's already scaled
    ''' size.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            ' --- AutoScaler
            MyBase.ScaleControl(factor, specified)

            ' --- Adjust the ListView Columns
            GuiScaler.ScaleListViewColumns(Me.lvConflicts, factor)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmIPConflicts_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Msg As String

        Try

            Me.Icon = My.Resources.BoxGray

            ' --- Initialize module level ListView sorting object
            ListSorter = New clsListViewSorter

            ' The settings error takes priority over the conflict message, but the same
            ' IPConflicts entries are still listed.
            If (Me.ShowIPError = True) Then

                ' --- If there's a problem doing the IP change and conflicts in the static range, display that error
                Me.Text = "IP Settings Error"
                Msg = "Settings could not be modified in the following static devices on this subnet."
                lblMsg.ForeColor = modVIPTool.FAIL_COLOR
                lblMsg.Text = Msg

            Else
                Me.Text = "IP Address Conflicts"

                ' --- Otherwise, let's display what's in the IPConflicts list
                If IPConflicts.Count = 0 Then
                    lblMsg.ForeColor = modVIPTool.GOOD_COLOR
                    lblMsg.Text = "No IP Address conflicts have been detected."
                Else
                    lblMsg.ForeColor = modVIPTool.FAIL_COLOR
                    lblMsg.Text = "The following IP Address conflicts have been detected:"
                End If
            End If

            ' --- Fill the ListView
            FillList()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try

            Me.Close()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub lvConflicts_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvConflicts.ColumnClick
        Try
            'Change the sorting parameters:
            '  Get the column that was clicked
            '  Swap the ascending/descending column sort option if necessary
            'Then sort the column
            ListSorter.SortOnColumnClick(lvConflicts, e.Column)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Function FillList() As Boolean
        Dim bSuccess As Boolean
        Dim dev As dbIPItem
        Dim sDesc As String
        Dim lvi As ListViewItem
        Dim NameList As Dictionary(Of String, String) = Nothing

        Try

            ' --- Start the update
            Me.lvConflicts.BeginUpdate()
            ' Clear the sorter so each Add does not re-sort the list; the list is sorted once
            ' after it is filled.
            Me.lvConflicts.ListViewItemSorter = Nothing

            ' --- Clear all items from the List View
            Me.lvConflicts.Items.Clear()

            ' --- Loop thru each entry in the Conflicts list
            If IPConflicts.Count > 0 Then

                ' --- Get list of device names
                dbAccess.Boxes_GetAllNames(NameList)

                For Each dev In IPConflicts

                    ' Reset on each pass so one device's name never carries over to the next.
                    sDesc = ""
                    ' Entries with an all-zero MAC skip the name lookup and are labelled "Virtual
                    ' IP Address".
                    If dev.MacNum = "00-00-00-00-00-00" Then
                        sDesc = "Virtual IP Address"
                    Else
                        ' --- See if this is a known device
                        If Not NameList Is Nothing AndAlso NameList.ContainsKey(dev.MacNum) Then
                            sDesc = NameList(dev.MacNum)
                        End If

                        ' --- If desc is still nothing, use the MAC address
                        If Len(sDesc) = 0 Then sDesc = dev.MacNum
                    End If

                    ' --- Set description 
                    lvi = New ListViewItem(sDesc)
                    ' --- Set IP address as subitem of ListViewItem
                    lvi.SubItems.Add(dev.IPAddr)
                    ' --- Add the ListViewItem to the ListView
                    Me.lvConflicts.Items.Add(lvi)

                Next

            End If

            ' --- Adjust width of IP column
            Me.lvConflicts.Columns.Item(IPCol).Width = -2

            ' --- Sort the table
            ListSorter.SortListView(lvConflicts)

            ' --- It worked!
            bSuccess = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            bSuccess = False
        Finally
            ' In Finally so the ListView resumes drawing even when filling throws.
            Me.lvConflicts.EndUpdate()
        End Try

        ' False after any exception; Load ignores the result.
        Return bSuccess
    End Function

#End Region

End Class
