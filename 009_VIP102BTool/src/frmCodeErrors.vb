Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums

''' <summary>
''' Lists dial codes that are in error. ErrorType picks the mode:
''' ConflictEntered - a code just entered on some page conflicts with InvalidCodes; the user may
''' accept the conflict (Continue sets AllowContinue) or go back (Close).
''' AllConflicts - every conflicting code in the system (View All Conflicts, Conflicts menu).
''' CodeLengths - every code whose length differs from the system dial code length; Clear Codes
''' removes them all and the list is checked again (AnyCleared, ClearedItems).
''' ErrorType, InvalidCodes and HadDetectError must be set before the form is shown.
''' </summary>
Friend Class frmCodeErrors

    Public Enum CodeErrorTypes As Integer
        AllConflicts = 1
        CodeLengths = 2
        ConflictEntered = 3
    End Enum

    ''' <summary>
    ''' The categories DialCodes_ClearBadLength handles, in the order they are cleared.
    ''' </summary>
    Private Shared ReadOnly LENGTH_CATEGORIES As CodeCategories() = {CodeCategories.Device, CodeCategories.AudioGroup,
        CodeCategories.ControlGroup, CodeCategories.PhoneBook, CodeCategories.CIDRinging, CodeCategories.CodeTrans,
        CodeCategories.AutoDest, CodeCategories.CallForward, CodeCategories.IOMapping, CodeCategories.Supervision,
        CodeCategories.Other}

    Private m_AllowContinue As Boolean = False
    Private m_AnyCleared As Boolean = False
    Private m_ClearedItems As New List(Of dbCodeItem)
    Private m_ListSorter As clsListViewSorter

    Public Property ErrorType As CodeErrorTypes = CodeErrorTypes.AllConflicts
    ''' <summary>
    ''' The code that was entered (ConflictEntered only); its DialCode is named in the message.
    ''' </summary>
    Public Property EnteredItem As dbCodeItem = Nothing
    Public Property InvalidCodes As List(Of dbCodeItem) = Nothing
    ''' <summary>
    ''' Set by the caller when the detection itself failed, so the list may be incomplete.
    ''' </summary>
    Public Property HadDetectError As Boolean = False
    ''' <summary>
    ''' After a clear, True refreshes only the main form's update-required state; False runs a
    ''' full RefreshDisplay.
    ''' </summary>
    Public Property AvoidFullRefresh As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' True once the user accepted the listed conflicts with Continue.
    ''' </summary>
    Public ReadOnly Property AllowContinue As Boolean
        Get
            Return m_AllowContinue
        End Get
    End Property

    ''' <summary>
    ''' True once a clear changed the database; callers then reload what they show.
    ''' </summary>
    Public ReadOnly Property AnyCleared As Boolean
        Get
            Return m_AnyCleared
        End Get
    End Property

    ''' <summary>
    ''' The listed codes that a clear removed (empty when nothing was cleared).
    ''' </summary>
    Public ReadOnly Property ClearedItems As List(Of dbCodeItem)
        Get
            Return m_ClearedItems
        End Get
    End Property

    Protected Overrides Sub ScaleControl(ByVal factor As System.Drawing.SizeF, ByVal specified As System.Windows.Forms.BoundsSpecified)
        Try
            MyBase.ScaleControl(factor, specified)
            GuiScaler.ScaleListViewColumns(lvCodes, factor)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub frmCodeErrors_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.BoxGray

            m_ListSorter = New clsListViewSorter
            m_ListSorter.OrderForSort = SortOrder.Ascending

            Select Case Me.ErrorType
                Case CodeErrorTypes.ConflictEntered
                    Me.Text = "Conflict Detected"
                    cmdClose.Text = "Cancel"
                Case CodeErrorTypes.CodeLengths
                    Me.Text = "Dial Code Lengths"
                Case Else
                    Me.Text = "Dial Code Conflicts"
            End Select

            ' Continue is only offered for an entered code, Clear only for wrong lengths.
            cmdContinue.Visible = (Me.ErrorType = CodeErrorTypes.ConflictEntered)
            cmdClear.Visible = (Me.ErrorType = CodeErrorTypes.CodeLengths)

            RefreshForm()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdContinue_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdContinue.Click
        Try
            m_AllowContinue = True
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        Try
            If Not HaveBadCodes() Then Exit Sub

            If MsgBox("All dial codes that are not " & CURRENT_CODE_LENGTH & " digits long will be cleared.  Do you want to continue?", _
                      MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Clear Dial Codes") <> MsgBoxResult.Yes Then
                Exit Sub
            End If

            Me.Cursor = Cursors.WaitCursor
            If Not ClearBadLengths() Then
                Me.Cursor = Cursors.Default
                MsgBox("The dial codes could not all be cleared at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If
            RefreshForm()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub lvCodes_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvCodes.ColumnClick
        Try
            If m_ListSorter IsNot Nothing Then m_ListSorter.SortOnColumnClick(lvCodes, e.Column)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Clears every wrong-length code in one transaction, then checks the lengths again. The codes
    ''' listed before the clear that are gone afterwards go to ClearedItems.
    ''' </summary>
    Friend Function ClearBadLengths() As Boolean
        Dim Success As Boolean = True
        Dim AnyChanged As Boolean = False
        Dim CatChanged As Boolean
        Dim TrxID As String = ""
        Dim Remaining As List(Of dbCodeItem) = Nothing

        Try
            If Not dbAccess.Transaction_Begin(TrxID) Then Return False

            For Each Category As CodeCategories In LENGTH_CATEGORIES
                CatChanged = False
                If Not dbAccess.DialCodes_ClearBadLength(Category, CURRENT_CODE_LENGTH, CatChanged) Then
                    Success = False
                    Exit For
                End If
                If CatChanged Then AnyChanged = True
            Next

            If Not Success Then
                dbAccess.Transaction_Rollback()
                Return False
            End If
            If Not dbAccess.Transaction_Commit() Then Return False

            If AnyChanged Then
                m_AnyCleared = True

                Me.HadDetectError = Not dbAccess.DialCodes_CheckLengths(CURRENT_CODE_LENGTH, Remaining)
                If Remaining Is Nothing Then Remaining = New List(Of dbCodeItem)

                If Me.InvalidCodes IsNot Nothing Then
                    For Each OldItem As dbCodeItem In Me.InvalidCodes
                        If Not Remaining.Exists(Function(x) x.CodeType = OldItem.CodeType AndAlso x.DialCode = OldItem.DialCode AndAlso _
                                                             x.MacNum = OldItem.MacNum AndAlso x.ItemIndex = OldItem.ItemIndex) Then
                            m_ClearedItems.Add(OldItem)
                        End If
                    Next
                End If
                Me.InvalidCodes = Remaining

                If Me.AvoidFullRefresh Then
                    frmMaine.DefInstance.RefreshUpdateRequired()
                Else
                    frmMaine.DefInstance.RefreshDisplay(False, True, True, True)
                End If
            End If

            Return Not Me.HadDetectError

        Catch ex As Exception
            dbAccess.Transaction_Rollback(TrxID)
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills the list from InvalidCodes: one row per code, the dial code and what uses it.
    ''' </summary>
    Friend Function FillList() As Boolean
        Dim Success As Boolean = True
        Dim BoxNames As Dictionary(Of String, String) = Nothing
        Dim LvItem As ListViewItem

        Try
            lvCodes.BeginUpdate()
            lvCodes.ListViewItemSorter = Nothing
            lvCodes.Items.Clear()

            If HaveBadCodes() Then
                ' A failed name lookup still lets the codes be listed with their MAC addresses.
                If Not dbAccess.Boxes_GetAllNames(BoxNames) Then Success = False

                For Each Code As dbCodeItem In Me.InvalidCodes
                    LvItem = New ListViewItem(Code.DialCode)
                    LvItem.SubItems.Add(CodeDescription(Code, BoxNames))
                    LvItem.Tag = Code
                    lvCodes.Items.Add(LvItem)
                Next
            End If

            lvCodes.Columns(lvCodes.Columns.Count - 1).Width = -2
            If m_ListSorter IsNot Nothing Then m_ListSorter.SortListView(lvCodes)

        Catch ex As Exception
            Success = False
            Trace.WriteLine(ex.ToString)
        Finally
            lvCodes.EndUpdate()
        End Try

        Return Success
    End Function

    Private Function HaveBadCodes() As Boolean
        Return (Me.InvalidCodes IsNot Nothing) AndAlso (Me.InvalidCodes.Count > 0)
    End Function

    Private Sub RefreshForm()
        Try
            Dim ListOK As Boolean = FillList()

            If Me.ErrorType = CodeErrorTypes.ConflictEntered Then
                Dim CodeStr As String = If(Me.EnteredItem IsNot Nothing, Me.EnteredItem.DialCode, "")
                lblMsg.ForeColor = FAIL_COLOR
                lblMsg.Text = "The dial code '" & CodeStr & "' conflicts with the following existing dial codes:"
            ElseIf Me.HadDetectError Or Not ListOK Then
                lblMsg.ForeColor = FAIL_COLOR
                lblMsg.Text = "Errors occurred while detecting dial code errors.  The list may be incomplete."
            ElseIf Not HaveBadCodes() Then
                lblMsg.ForeColor = GOOD_COLOR
                If Me.ErrorType = CodeErrorTypes.CodeLengths Then
                    lblMsg.Text = "All detected dial codes are the correct length."
                Else
                    lblMsg.Text = "No dial code conflicts have been detected."
                End If
            Else
                lblMsg.ForeColor = FAIL_COLOR
                If Me.ErrorType = CodeErrorTypes.CodeLengths Then
                    lblMsg.Text = "The following dial codes are not " & CURRENT_CODE_LENGTH & " digits long and should be corrected:"
                Else
                    lblMsg.Text = "The following dial code conflicts have been detected:"
                End If
            End If

            cmdClear.Enabled = HaveBadCodes()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
