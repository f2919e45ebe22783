''' <summary>
''' Keeps a ListView and a dictionary keyed by ListViewItem.Name in step, so items can be found by
''' key without scanning the list. Items added to or removed from the ListView directly bypass the
''' dictionary.
''' </summary>
Friend Class clsListItemTracker
    '*** Object variables
    Private m_ListView As ListView
    ''' <summary>
    ''' Keys use the default string comparer, so they are case-sensitive: "Dev1" and "dev1" are
    ''' separate items.
    ''' </summary>
    Private m_Items As Dictionary(Of String, ListViewItem)

    '*** Initialized the class
    Public Sub New(ByVal BoundList As ListView)
        ' BoundList is not checked. If it is Nothing, later calls fail inside their catch blocks
        ' and return False or Nothing.
        Try

            '*** Store local values
            m_ListView = BoundList
            m_Items = New Dictionary(Of String, ListViewItem)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '*** Adds a single list item object
    Public Function AddItem(ByVal Item As ListViewItem) As Boolean
        Try
            Dim Result As Boolean = False
            ' Item names must be non-blank and unique. A Nothing item throws; the exception is
            ' caught and False is returned. A name already tracked also returns False.
            If Not String.IsNullOrWhiteSpace(Item.Name) AndAlso Not m_Items.ContainsKey(Item.Name) Then
                m_ListView.Items.Add(Item)
                m_Items.Add(Item.Name, Item)
                Result = True
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    '*** Removes all items from the list and resets the tracker
    Public Function ClearList() As Boolean
        Try
            ' Clears every item in the ListView, including ones added without the tracker.
            m_ListView.Items.Clear()
            m_Items.Clear()
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    '*** Returns true if the specified item is tracked here
    Public Function ContainsItem(ByVal ItemKey As String) As Boolean
        Dim Result As Boolean
        Try
            Result = False
            If Not String.IsNullOrWhiteSpace(ItemKey) AndAlso m_Items.ContainsKey(ItemKey) Then
                Result = True
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Result
        End Try
    End Function

    '*** Returns the requested list item, if found
    Public Function GetItem(ByVal ItemKey As String) As ListViewItem
        Try
            Dim Result As ListViewItem = Nothing
            If Not String.IsNullOrWhiteSpace(ItemKey) AndAlso m_Items.ContainsKey(ItemKey) Then
                Result = m_Items.Item(ItemKey)
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Nothing
        End Try
    End Function

    '*** Inserts a list item at the specified index
    Public Function InsertItem(ByVal Index As Integer, ByVal Item As ListViewItem) As Boolean
        Try
            Dim Result As Boolean = False
            If Not String.IsNullOrWhiteSpace(Item.Name) AndAlso Not m_Items.ContainsKey(Item.Name) Then
                ' An out-of-range Index throws from Insert before the dictionary is touched, so
                ' nothing is tracked and False is returned.
                m_ListView.Items.Insert(Index, Item)
                m_Items.Add(Item.Name, Item)
                Result = True
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    '*** Removes a specified list item
    Public Function RemoveItem(ByVal Item As ListViewItem) As Boolean
        Try
            Dim Result As Boolean = False
            If Not String.IsNullOrWhiteSpace(Item.Name) Then
                ' Item.Remove takes the item out of whatever ListView owns it. Dictionary.Remove
                ' does not throw on an unknown name, so an untracked item with a name still
                ' returns True.
                Item.Remove()
                m_Items.Remove(Item.Name)
                Result = True
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    Public Function RemoveItem(ByVal ItemKey As String) As Boolean
        Try
            Dim Result As Boolean = False
            ' Blank or unknown keys give Nothing here, so this overload returns False for them.
            Dim Item As ListViewItem = GetItem(ItemKey)
            If Item IsNot Nothing Then
                Result = RemoveItem(Item)
            End If
            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
End Class
