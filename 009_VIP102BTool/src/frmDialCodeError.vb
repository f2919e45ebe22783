' Read-only report dialog that lists dial codes and a description of what each belongs to. The
' caller sets CodeErrorType, CodesToList and, for an entered-code conflict, EnteredCode before
' showing the form. Load uses those values to pick the title, message, message colour and sort
' order, then calls FillList. FillList loads box names once, and MACs once if a hunt group code is
' present, to build one row per code through CodeDescription. A column click re-sorts the list
' through the same sorter.
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport

Class frmDialCodeError
    Inherits System.Windows.Forms.Form

    Private Sub frmDialCodeError_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.Icon = My.Resources.Resources.BoxGray
            ' The sorter must exist before FillList and any column click, since both use it.
            ListSorter = New clsListViewSorter
            Select Case Me.CodeErrorType
                Case CodeErrorTypes.AllConflicts
                    Me.Text = "Dial Code Conflicts"
                    ListSorter.OrderForSort = Windows.Forms.SortOrder.Ascending
                    If Me.HaveBadCodes Then
                        lblMsg.ForeColor = FAIL_COLOR
                        lblMsg.Text = "The following dial code conflicts have been detected:"
                    Else
                        lblMsg.ForeColor = GOOD_COLOR
                        lblMsg.Text = "No dial code conflicts have been detected."
                    End If
                Case CodeErrorTypes.CodeLengths
                    Me.Text = "Dial Code Lengths"
                    ' With no sort order, rows keep the order of CodesToList.
                    ListSorter.OrderForSort = Windows.Forms.SortOrder.None
                    If Me.HaveBadCodes Then
                        lblMsg.ForeColor = FAIL_COLOR
                        lblMsg.Text = "The following dial codes are the wrong length and should be corrected:"
                    Else
                        lblMsg.ForeColor = GOOD_COLOR
                        lblMsg.Text = "All detected dial codes are the correct length."
                    End If
                ' This case is always shown in the fail colour, even if CodesToList is empty.
                Case CodeErrorTypes.ConflictEntered
                    Me.Text = "Conflict Detected"
                    ListSorter.OrderForSort = Windows.Forms.SortOrder.Ascending
                    lblMsg.ForeColor = FAIL_COLOR
                    lblMsg.Text = "The dial code '" & Me.EnteredCode & "' conflicts with the following existing dial codes:"
                ' Also reached when CodeErrorType was never set, because its default of 0 matches
                ' no member of CodeErrorTypes.
                Case Else
                    Me.Text = "Dial Code Error"
                    lblMsg.ForeColor = WORK_COLOR
                    lblMsg.Text = ""
            End Select
            ' The Boolean result is not checked, so a partial fill still shows whatever rows were
            ' added.
            FillList()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private ListSorter As clsListViewSorter
    Enum CodeErrorTypes
        AllConflicts = 1
        CodeLengths = 2
        ConflictEntered = 3
    End Enum
    Private _EnteredCode As String = ""
    Public Property EnteredCode() As String
        Get
            Return _EnteredCode
        End Get
        Set(value As String)
            _EnteredCode = value
        End Set
    End Property
    Private _CodeErrorType As CodeErrorTypes
    Public Property CodeErrorType() As CodeErrorTypes
        Get
            Return _CodeErrorType
        End Get
        Set(value As CodeErrorTypes)
            _CodeErrorType = value
        End Set
    End Property
    Private _CodesToList As List(Of dbCodeItem)
    Public Property CodesToList() As List(Of dbCodeItem)
        Get
            Return _CodesToList
        End Get
        Set(value As List(Of dbCodeItem))
            _CodesToList = value
        End Set
    End Property
    ''' <summary>
    ''' False when CodesToList is Nothing or empty; Load and FillList both use this to decide
    ''' between the success and failure messages and whether to list anything.
    ''' </summary>
    Public ReadOnly Property HaveBadCodes() As Boolean
        Get
            If Me.CodesToList IsNot Nothing AndAlso Me.CodesToList.Count > 0 Then Return True
            Return False
        End Get
    End Property

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub lvCodes_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvCodes.ColumnClick
        Try
            ListSorter.SortOnColumnClick(lvCodes, e.Column)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Function FillList() As Boolean
        'fill listview with code
        'return true if successful, false otherwise

        Dim Conds As BoxConditions
        Dim CodeDesc As String
        Dim LvItem As System.Windows.Forms.ListViewItem
        Dim Macs As HashSet(Of String) = Nothing
        Dim BoxNames As Dictionary(Of String, String) = Nothing
        Dim Success, HasMoreBoxes As Boolean

        Try
            Success = True
            HasMoreBoxes = False
            lvCodes.BeginUpdate()
            ' The sorter is detached so adding items does not reorder them one at a time; the list
            ' is sorted once at the end.
            lvCodes.ListViewItemSorter = Nothing
            lvCodes.Items.Clear()
            If Me.HaveBadCodes Then
                'List the codes
                If dbAccess.Boxes_GetAllNames(BoxNames) = False Then
                    ' Listing continues without box names; BoxNames may then be Nothing when it is
                    ' passed to CodeDescription.
                    Success = False
                End If
                For Each code As dbCodeItem In Me.CodesToList
                    ' MACs are fetched at most once, and only if some code is a hunt group
                    ' code. Otherwise Macs stays Nothing when passed to CodeDescription.
                    If code.CodeType = CodeTypes.HuntGroupCode Then
                        If HasMoreBoxes = False Then
                            HasMoreBoxes = True
                            Conds = New BoxConditions
                            Conds.DevCondition = DevConditionTypes.AnyDevice
                            ' HasMoreBoxes is already True, so a failed fetch is not retried for
                            ' later hunt group codes; Success becomes False and Macs may stay
                            ' Nothing.
                            If dbAccess.Boxes_GetMacs(Macs, Conds) = False Then
                                Success = False
                            End If
                        End If
                    End If

                    CodeDesc = CodeDescription(code, Macs, BoxNames)

                    LvItem = New System.Windows.Forms.ListViewItem(code.DialCode)
                    LvItem.SubItems.Add(CodeDesc)
                    lvCodes.Items.Add(LvItem)
                Next
            End If
            ' In WinForms a width of -2 auto-sizes the last column to fill the remaining width, so
            ' long descriptions are not cut off.
            lvCodes.Columns(lvCodes.Columns.Count - 1).Width = -2
            ListSorter.SortListView(lvCodes)

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            Return False
        Finally
            ' Placed in Finally so the ListView redraws even when filling throws partway through.
            lvCodes.EndUpdate()
        End Try

    End Function
End Class
