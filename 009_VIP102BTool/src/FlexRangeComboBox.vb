''' <summary>
''' This special version of a ComboBox allows the insertion of an integer value typed,
''' that is not already on the list, but which lies within the values of
''' the range of the list if the Style = DropDown and the value is an integer.
''' </summary>
Friend Class FlexRangeComboBox
    Inherits System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Index of the one typed value inserted into the list, or -1 when none is inserted.
    ''' </summary>
    Private m_AddedIndex As Integer = -1

    Public Sub New()
        '  call designer
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' use this to clear this control's list
    ''' </summary>
    Public Sub Clear()
        Try
            Items.Clear()
            ' Reset so that a stale index cannot later remove a real item that took its place.
            m_AddedIndex = -1
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub FlexRangeComboBox_DropDown(sender As Object, e As System.EventArgs) Handles Me.DropDown
        Try
            If Me.DropDownStyle = ComboBoxStyle.DropDown Then ' only VB1000 devices
                Dim indx As Integer
                Dim val2 As Integer
                ' Val reads leading digits only, so "12ab" gives 12 and empty text gives 0. A
                ' value too large for CInt throws and is traced below.
                Dim val1 As Integer = CInt(Val(Me.Text))

                '  first remove any item previously added
                RemoveLastAdded()

                '  then find slot to insert new entry
                If Me.Items.Count > 0 Then
                    ' Assumes the list is in ascending order. The value goes before the first
                    ' larger item, so one below the first item goes in at index 0. An equal value
                    ' or one above the last item adds nothing.
                    For indx = 0 To (Me.Items.Count - 1)
                        val2 = CInt(Val(Me.Items(indx)))
                        If val2 = val1 Then
                            Exit For
                        ElseIf val2 > val1 Then
                            Me.Items.Insert(indx, val1)
                            m_AddedIndex = indx
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' as you type characters, allow only integer values to be entered
    ''' </summary>
    Private Sub FlexRangeComboBox_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Try
            Dim lTemp As Integer = AscW(e.KeyChar)
            ' A code of 0 after this call means the key is swallowed.
            Allow_Digits_Only(lTemp)
            If lTemp = 0 Then e.Handled = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' On any failure the key is dropped rather than passed through.
            e.Handled = True
        End Try
    End Sub

    ''' <summary>
    ''' Keeps at most one typed value in the list. The inserted item stays while the text still
    ''' equals it, so reopening the list does not insert a duplicate.
    ''' </summary>
    Private Sub RemoveLastAdded()
        Try
            If m_AddedIndex >= 0 Then
                ' An index past the end means items were removed elsewhere, so forget it without
                ' removing anything.
                If m_AddedIndex >= Me.Items.Count Then
                    ' an item was removed some how. Reset.
                    m_AddedIndex = -1
                Else
                    ' remove the item just added if the Text is different than it.
                    Dim val1 As Integer = CInt(Val(Me.Text))
                    Dim val2 As Integer = CInt(Val(Me.Items(m_AddedIndex)))
                    If (val1 <> val2) Then
                        Me.Items.RemoveAt(m_AddedIndex)
                        m_AddedIndex = -1
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
