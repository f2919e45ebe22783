' Drives column-click sorting for a WinForms ListView. clsListViewSorter remembers the current
' column, direction and comparison mode. Each SortOnColumnClick overload routes to
' PerformSortOnColumnClick, which toggles the direction on a repeat click or resets to ascending
' for a new column. SortListView then installs a fresh ListViewItemComparer on the control. The
' comparer reads subitem text or Tag, compares as strings or decimals, and negates the result for
' descending order. State persists between clicks, so the same instance must be reused for the
' toggle to work.
Imports System.Windows.Forms

Class clsListViewSorter

    Private m_ColumnForSort As Integer = 0
    Private m_OrderForSort As SortOrder = SortOrder.Ascending
    Private m_IsNumericColumn As Boolean = False
    Private m_UseColumnTag As Boolean = False

    ''' <summary>
    ''' Only PerformSortOnColumnClick sets this, and only to True; after that it stays True until a
    ''' constructor or caller resets it.
    ''' </summary>
    Private _DidColumnSort As Boolean = False
    Public Property DidColumnSort() As Boolean
        'indicates if one of the SortOnColumnClick functions returned true; false if no sort was performed
        Get
            Return _DidColumnSort
        End Get
        Set(ByVal value As Boolean)
            _DidColumnSort = value
        End Set
    End Property

    Public Sub New()
        Try
            ColumnForSort = 0
            OrderForSort = SortOrder.Ascending
            IsNumericColumn = False
            UseColumnTag = False
            DidColumnSort = False
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Assigns through the property setters, so negative columns become 0 and unknown orders become
    ''' None.
    ''' </summary>
    Public Sub New(ByVal column As Integer, ByVal order As SortOrder, ByVal numericCol As Boolean, ByVal useTag As Boolean)
        Try
            ColumnForSort = column
            OrderForSort = order
            IsNumericColumn = numericCol
            UseColumnTag = useTag
            DidColumnSort = False
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Negatives clamp to 0 here; the upper bound is checked only in SortListView against the live
    ''' column count.
    ''' </summary>
    Public Property ColumnForSort() As Integer
        Get
            Return m_ColumnForSort
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then
                m_ColumnForSort = 0
            Else
                m_ColumnForSort = value
            End If
        End Set
    End Property

    Public Property IsNumericColumn() As Boolean
        Get
            Return m_IsNumericColumn
        End Get
        Set(ByVal value As Boolean)
            m_IsNumericColumn = value
        End Set
    End Property

    Public Property OrderForSort() As SortOrder
        'validate against ascending, descending or none
        Get
            Return m_OrderForSort
        End Get
        Set(ByVal value As SortOrder)
            ' Any other value, for example an integer cast to SortOrder, is stored as None.
            If value = SortOrder.Ascending Or value = SortOrder.Descending Or value = SortOrder.None Then
                m_OrderForSort = value
            Else
                m_OrderForSort = SortOrder.None
            End If
        End Set
    End Property

    Public Property UseColumnTag() As Boolean
        Get
            Return m_UseColumnTag
        End Get
        Set(ByVal value As Boolean)
            m_UseColumnTag = value
        End Set
    End Property

    Public Function SortListView(ByRef lv As ListView) As Boolean
        'returns true if the listview sorter was assigned, regardless of whether a sort is actually performed;
        'returns false if there are no columns or the column range is invalid
        Try
            Dim DidSort As Boolean = False

            If lv.Columns.Count > 0 Then
                ' Example: with 3 columns, ColumnForSort 3 fails this check, the sorter is cleared
                ' and the method returns False.
                If ColumnForSort < lv.Columns.Count Then
                    ' In WinForms, assigning ListViewItemSorter makes the ListView sort, so every
                    ' call re-sorts even when the settings are unchanged.
                    lv.ListViewItemSorter = New ListViewItemComparer(ColumnForSort, OrderForSort, IsNumericColumn, UseColumnTag)
                    DidSort = True
                End If
            End If

            If Not DidSort Then
                'no valid column to sort on, so clear the sorter
                lv.ListViewItemSorter = Nothing
            End If

            Return DidSort

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' These overloads default the missing flags to False, and each call overwrites the stored
    ''' mode, so a numeric or tag column must pass its flags on every click.
    ''' </summary>
    Public Function SortOnColumnClick(ByRef lv As ListView, ByVal clickedColumn As Integer) As Boolean
        Try
            Return PerformSortOnColumnClick(lv, clickedColumn, False, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function SortOnColumnClick(ByRef lv As ListView, ByVal clickedColumn As Integer, ByVal numericCol As Boolean) As Boolean
        Try
            Return PerformSortOnColumnClick(lv, clickedColumn, numericCol, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function SortOnColumnClick(ByRef lv As ListView, ByVal clickedColumn As Integer, ByVal numericCol As Boolean, ByVal useTag As Boolean) As Boolean
        Try
            Return PerformSortOnColumnClick(lv, clickedColumn, numericCol, useTag)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns whether a sorter was installed; callers outside the class only see this through the
    ''' public overloads.
    ''' </summary>
    Private Function PerformSortOnColumnClick(ByRef lv As ListView, ByVal clickedColumn As Integer, ByVal numericCol As Boolean, ByVal useTag As Boolean) As Boolean

        Dim DidSort As Boolean = False

        Try
            'set the column type
            IsNumericColumn = numericCol
            UseColumnTag = useTag

            'if the clicked column is different then set it as column to sort
            If Not clickedColumn = ColumnForSort Then
                'it's a different column. Set it as col to sort and set ascending order
                ColumnForSort = clickedColumn
                OrderForSort = SortOrder.Ascending
            Else
                'it's the same column. Change the sort direction.
                If OrderForSort = SortOrder.Ascending Then
                    OrderForSort = SortOrder.Descending
                Else
                    OrderForSort = SortOrder.Ascending
                End If
            End If

            DidSort = SortListView(lv)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Finally also runs after an exception, but DidSort is still False then, so the flag
            ' is raised only after a successful install.
            If DidSort Then
                DidColumnSort = True
            End If
        End Try

        Return DidSort

    End Function

End Class

''' <summary>
''' IComparer handed to ListView.ListViewItemSorter; it receives ListViewItem objects and compares
''' one subitem column.
''' </summary>
Class ListViewItemComparer
    Implements IComparer

    Private m_col As Integer = 0
    Private m_order As SortOrder = SortOrder.Ascending
    Private m_numericCol As Boolean = False
    Private m_useTag As Boolean = False

    Public Sub New()
        m_col = 0
        m_order = SortOrder.Ascending
        m_numericCol = False
        m_useTag = False
    End Sub

    Public Sub New(ByVal column As Integer, ByVal order As SortOrder, ByVal numericCol As Boolean, ByVal useTag As Boolean)
        m_col = column
        m_order = order
        m_numericCol = numericCol
        m_useTag = useTag
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        ' Every branch overwrites this initial value.
        Dim returnVal As Integer = -1

        If m_useTag Then
            If m_numericCol Then
                ' Val parses the leading numeric part of the tag as a Double, so "12abc" gives 12
                ' and "abc" gives 0; CDec then allows a Decimal comparison.
                returnVal = Decimal.Compare(CDec(Val(DirectCast(x, ListViewItem).SubItems(m_col).Tag)), CDec(Val(DirectCast(y, ListViewItem).SubItems(m_col).Tag)))
            Else
                ' CStr of a Nothing tag yields Nothing, which String.Compare orders before any
                ' string.
                returnVal = String.Compare(CStr(DirectCast(x, ListViewItem).SubItems(m_col).Tag), CStr(DirectCast(y, ListViewItem).SubItems(m_col).Tag))
            End If
        Else
            If m_numericCol Then
                returnVal = Decimal.Compare(CDec(Val(DirectCast(x, ListViewItem).SubItems(m_col).Text)), CDec(Val(DirectCast(y, ListViewItem).SubItems(m_col).Text)))
            Else
                ' The text comparison is lexical, so "10" sorts before "9"; numeric columns need
                ' the numeric flag.
                returnVal = String.Compare(DirectCast(x, ListViewItem).SubItems(m_col).Text, DirectCast(y, ListViewItem).SubItems(m_col).Text)
            End If
        End If

        ' Only Descending negates the result, so a stored None sorts the same as ascending.
        If m_order = SortOrder.Descending Then returnVal *= -1
        Return returnVal

    End Function

End Class
