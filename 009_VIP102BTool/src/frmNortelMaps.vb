Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports VoipDataAccess
Imports VoipDataAccess.DataItems

''' <summary>
''' Lets the user map Nortel groups 1 to 9 of one box, identified by MacNum, to that box's audio
''' groups; MacNum must be set before the form loads.
''' </summary>
Friend Class frmNortelMaps
    '   This form class manages the Nortel Group Mappings for a single box.
    Inherits System.Windows.Forms.Form

#Region " Class Variables "

    Private Const ColGroupNum As Integer = 0
    Private Const ColGroupID As Integer = 1

    Private m_MacNum As String

    Private m_InfoChanged As Boolean    '   True if the grid has changed since it was loaded

#End Region

#Region " Class Methods "

#Region " Constructor "

    Public Sub New()
        '   Create this object instance and perform initializations.
        MyBase.New()
        '   This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

#Region " Form Event Handlers "

    Private Sub frmNortelMaps_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        '   Initialize the form before it is displayed.
        Try
            ' Load errors are only traced; the form is still shown, possibly with an empty grid.
            Me.Icon = My.Resources.BoxGray
            LoadData()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Class Properties "

    Public Property MacNum() As String
        '   The MAC address of the box to which this form pertains.
        Get
            Return m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property

#End Region

#Region " Form Control Event Handlers "

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        '   User is done with this window and does not want to save any changes.
        Try
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdClearAll_Click(sender As Object, e As EventArgs) Handles cmdClearAll.Click

        Try
            If dg1.Rows.Count > 0 And dg1.Columns.Count > 0 Then
                For Each row As DataGridViewRow In dg1.Rows
                    ' Sets every row to None; each change raises CellValueChanged, so OK then
                    ' deletes all maps for the box.
                    row.Cells(colGroupID).Value = ""
                Next
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        '   User is done with this window and wants to save any changes.
        Try
            ' On failure the dialog stays open so the user's choices are not lost.
            If Not SaveData() Then
                MsgBox("The Nortel Group Mappings for this device could not be saved.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, _
                       "Data Error")
            Else
                Me.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " dg1 Event Handlers "

    Private Sub dg1_CellValueChanged(ByVal sender As Object, _
                        ByVal e As DataGridViewCellEventArgs) Handles dg1.CellValueChanged
        Try
            m_InfoChanged = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Handling this stops the grid's default error dialog; the error is only traced.
    ''' </summary>
    Private Sub dg1_DataError(ByVal sender As Object, _
                            ByVal e As DataGridViewDataErrorEventArgs) Handles dg1.DataError
        Try
            Trace.WriteLine(e.Exception.ToString)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region " Load/Save Data Functions "

    ''' <summary>
    ''' Combo item: GroupID is stored in the cell, GroupText is shown.
    ''' </summary>
    Private Class GroupItem
        Private m_GroupID As String
        Private m_GroupText As String

        Public Property GroupID() As String
            Get
                Return m_GroupID
            End Get
            Set(value As String)
                m_GroupID = value
            End Set
        End Property

        Public Property GroupText() As String
            Get
                Return m_GroupText
            End Get
            Set(value As String)
                m_GroupText = value
            End Set
        End Property
    End Class

    Private Function LoadData() As Boolean
        '   Load UI information for the current box into memory
        '   variables and display it in the UI.
        Dim GroupID As String
        Dim i As Integer
        Dim GoodSoFar As Boolean = True
        Dim HasIP As Boolean

        Dim rtn As Boolean = False

        Dim Box As dbBox = Nothing
        Dim Groups As List(Of dbGroup) = Nothing
        Dim NortelMaps As Dictionary(Of Integer, dbNortelMaps) = Nothing

        Try

            dg1.SuspendLayout()

            '   Setup grid to receive the data.

            dg1.Columns.Clear()

            dg1.AutoGenerateColumns = False
            dg1.AllowUserToResizeRows = False
            dg1.AllowUserToAddRows = False
            dg1.AllowUserToDeleteRows = False
            dg1.MultiSelect = False
            dg1.RowHeadersVisible = False
            dg1.SelectionMode = DataGridViewSelectionMode.CellSelect
            dg1.DefaultCellStyle.ForeColor = SystemColors.ControlText
            dg1.DefaultCellStyle.SelectionForeColor = SystemColors.ControlText
            dg1.DefaultCellStyle.BackColor = SystemColors.Window
            dg1.DefaultCellStyle.SelectionBackColor = SystemColors.Window

            '   Nortel Group #
            Dim ColGroup As New System.Windows.Forms.DataGridViewTextBoxColumn
            ColGroup.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            ColGroup.FillWeight = 30 '   %
            ColGroup.SortMode = DataGridViewColumnSortMode.NotSortable
            ColGroup.HeaderText = "Nortel Group"
            ColGroup.ValueType = GetType(Integer)
            ColGroup.ReadOnly = True

            dg1.Columns.Add(ColGroup)

            '   Associated Audio Group ID
            Dim ColGroupID As New DataGridViewComboBoxColumn
            ColGroupID.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            ColGroupID.FillWeight = 70  '   %
            ColGroupID.SortMode = DataGridViewColumnSortMode.NotSortable
            ColGroupID.HeaderText = "Associated Audio Group"
            ColGroupID.DisplayStyleForCurrentCellOnly = True
            ' Cell values are the GroupID strings (ValueMember), not the GroupItem objects.
            ColGroupID.ValueType = GetType(String)

            ColGroupID.DisplayMember = "GroupText"
            ColGroupID.ValueMember = "GroupID"

            ColGroupID.Items.Clear()

            '   The first group is always "blank"
            Dim FirstGroup As New GroupItem()
            ' An empty GroupID means no mapping; SaveData writes no record for such a row.
            FirstGroup.GroupID = ""
            FirstGroup.GroupText = "None"
            ColGroupID.Items.Add(FirstGroup)

            Dim GroupLookup As New HashSet(Of String)

            ' If the groups cannot be read, only None is offered, but the column and the nine rows
            ' are still built.
            If Not dbAccess.Groups_GetByBox(m_MacNum, Groups) Then
                GoodSoFar = False

            ElseIf Groups.Count > 0 Then

                If Not dbAccess.Boxes_GetItem(Box, m_MacNum) Then
                    GoodSoFar = False
                Else
                    '   Determine if this box supports IP addresses.
                    HasIP = DEVINFO(Box.DevType).ScopeDefs.HasFeature( _
                                        Box.GetVersion)
                    
                    For i = 0 To Groups.Count - 1
                        GroupID = Groups(i).GroupID

                        ' Blank IDs are skipped since "" is already the None item; without HasIP
                        ' only groups with ScopeID 0 are offered.
                        If Len(GroupID) > 0 AndAlso _
                                (HasIP Or (Not HasIP And Groups(i).ScopeID = 0)) Then

                            Dim version As New GroupItem()
                            version.GroupID = GroupID
                            version.GroupText = Groups(i).ToString
                            ColGroupID.Items.Add(version)

                            GroupLookup.Add(GroupID)
                        End If
                    Next
                End If

            End If
            
            '   Associated Audio Group 
            dg1.Columns.Add(ColGroupID)

            ' ***** Has Saved Nortel Maps *****
            If Not dbAccess.NortelMaps_GetMaps(m_MacNum, NortelMaps) Then
                GoodSoFar = False
            End If

            ' Always nine rows, one per Nortel group; the dictionary is keyed by group number.
            For i = 1 To 9
                GroupID = ""

                If Not NortelMaps Is Nothing AndAlso NortelMaps.ContainsKey(i) Then
                    GroupID = NortelMaps(i).GroupID

                    ' When the groups were read, a saved group that is no longer offered (deleted,
                    ' or scoped on a box without HasIP) is shown as None, because a combo cell
                    ' value missing from the items raises DataError.
                    If GoodSoFar AndAlso Not GroupLookup.Contains(GroupID) Then
                        GroupID = ""
                        rtn = True
                    End If
                End If

                Dim row As New DataGridViewRow
                row.CreateCells(dg1)

                ' Indexes 0 and 1 must match ColGroupNum and ColGroupID and the order the columns
                ' were added.
                row.Cells(0).Value = i
                row.Cells(1).Value = GroupID

                dg1.Rows.Add(row)
            Next

            ' False if any read failed, yet the grid is still filled; the Load handler ignores the
            ' result.
            Return GoodSoFar

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            dg1.ResumeLayout()
            ' This overrides anything CellValueChanged set while rows were added, so the flag is
            ' True only when a saved mapping was dropped below, and OK then rewrites the maps
            ' without it.
            m_InfoChanged = rtn
        End Try

    End Function

    Private Function SaveData() As Boolean
        '   Save UI information for the current box, from
        '   the UI into the database.
        Dim errctxt As DataGridViewDataErrorContexts

        Dim NortelMaps As List(Of dbNortelMaps)
        Dim NortelMap As dbNortelMaps

        Dim Row As DataGridViewRow

        Dim GroupID As String
        Dim ItemsChanged As Boolean
        Dim GoodSoFar As Boolean = True
        Dim GroupNum As Integer
        Dim TransactionID As String = ""

        Try
            ' Blocks edits and repeated clicks during the write; Finally re-enables the form even
            ' after a failure.
            Me.Enabled = False
            Me.Cursor = Cursors.WaitCursor

            '   Fetch the local values, and store directly into db.

            '/// Has Nortel Maps ///
            If dg1.Rows.Count > 0 And dg1.Columns.Count > 0 Then

                ' Pushes a pending combo selection into its cell so it is read below and marks the
                ' grid as changed.
                dg1.CommitEdit(errctxt)

                ' With nothing changed no write is done, and True is returned so the dialog
                ' closes.
                If m_InfoChanged Then

                    NortelMaps = New List(Of dbNortelMaps)

                    For Each row In dg1.Rows
                        GroupNum = CInt(row.Cells(colGroupNum).Value)
                        GroupID = CStr(row.Cells(ColGroupID).Value)

                        ' Rows set to None or with a number outside 1 to 9 produce no record.
                        If Len(GroupID) > 0 AndAlso (GroupNum >= 1 And GroupNum <= 9) Then
                            NortelMap = New dbNortelMaps()

                            NortelMap.MacNum = m_MacNum
                            NortelMap.GroupNum = GroupNum
                            NortelMap.GroupID = GroupID

                            NortelMaps.Add(NortelMap)
                        End If
                    Next

                    ' Delete then add inside one transaction, so the box ends up with exactly the
                    ' grid's mapped rows, or keeps its old rows if any step fails.
                    If Not dbAccess.Transaction_Begin(TransactionID) Then
                        GoodSoFar = False

                    Else
                        '   Save the changes to the database.                      

                        '   1. Delete all "NortelMaps" records that match the current
                        '   MAC address.
                        If GoodSoFar Then
                            If Not dbAccess.NortelMaps_Delete(m_MacNum, ItemsChanged) Then
                                GoodSoFar = False
                            End If
                        End If

                        '   2. Add all items in the dgv
                        If GoodSoFar Then
                            If Not dbAccess.NortelMaps_Add(NortelMaps) Then
                                GoodSoFar = False
                            End If
                        End If

                        '   3. Set the "UpdateRequired" flag.
                        If GoodSoFar Then
                            If Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
                                GoodSoFar = False
                            End If
                        End If

                        '   4. Commit or rollback the write.
                        If Not GoodSoFar Then
                            dbAccess.Transaction_Rollback()
                        Else
                            ' The commit result becomes the return value; the main form is told
                            ' only after a successful commit.
                            GoodSoFar = dbAccess.Transaction_Commit()

                            If GoodSoFar Then
                                '   Inform the form to which this window
                                '   belongs that program data needs to be
                                '   written out to the box.
                                frmMaine.DefInstance.SetUpdateRequired( _
                                            True, m_MacNum)
                            End If
                        End If

                    End If

                End If

            End If

            Return GoodSoFar

        Catch ex As Exception
            GoodSoFar = False
            dbAccess.Transaction_Rollback(TransactionID)
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            Me.Cursor = Cursors.Default
            Me.Enabled = True
        End Try

    End Function

#End Region

#End Region

End Class
