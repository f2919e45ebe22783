''' <summary>
''' A combo box whose items pair a value with a description and display them as "value -
''' description". Items go in through AddItem and are chosen by value through SelectItemValue.
''' GetItemValue reads the value back by parsing the current text, not the selected item. In
''' DropDown style, DropDown saves the text, SelectionChangeCommitted marks a user choice, and
''' DropDownClosed puts the saved text back when the list closes without a commit and the selected
''' value differs. Both fields are reset after every close, and errors in each method are traced and
''' swallowed.
''' </summary>
Friend Class StringComboBox

    ''' <summary>
    ''' ToString returns the description, which the combo box shows as item text, while ItemVal
    ''' keeps the raw value used for matching.
    ''' </summary>
    Private Class ItemForList
        Public Property ItemVal As String = ""
        Public Property ItemDesc As String = ""
        Public Property ItemTag As String = ""
        Public Sub New(ByVal Value As String, ByVal Description As String)
            Try
                _ItemVal = Value
                _ItemDesc = Description
                _ItemTag = ""
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
        End Sub
        Public Sub New(ByVal Value As String, ByVal Description As String, ByVal Tag As String)
            Try
                _ItemVal = Value
                _ItemDesc = Description
                _ItemTag = Tag
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
        End Sub
        Public Overrides Function ToString() As String
            Return _ItemDesc
        End Function
    End Class

    ''' <summary>
    ''' GetItemValue keeps only the text before the first hyphen, so the text "A-1 - Foo" yields
    ''' "A".
    ''' </summary>
    Private Const SEPARATOR_CHAR As String = "-"
    ''' <summary>
    ''' Set by SelectionChangeCommitted and cleared on DropDown and after each DropDownClosed, so it
    ''' only reflects the current open list.
    ''' </summary>
    Private m_Committed As Boolean = False
    Private m_CurrentText As String = ""

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub StringComboBox_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.DropDown
        Try
            m_Committed = False
            m_CurrentText = Me.Text

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub StringComboBox_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.DropDownClosed
        Try
            ' Restoring the text applies only to the editable DropDown style.
            If (Me.DropDownStyle = ComboBoxStyle.DropDown) Then
                If m_Committed = False Then
                    Dim idx As Integer
                    Dim CommitText As String
                    idx = Me.SelectedIndex
                    If idx >= 0 Then
                        CommitText = CType(Me.Items(idx), ItemForList).ItemVal
                    Else
                        CommitText = ""
                    End If
                    ' The comparison ignores case, so with saved text "abc" and a selected value
                    ' "ABC" the text is left as it is.
                    If String.Compare(CommitText, m_CurrentText, True) <> 0 Then
                        Me.Text = m_CurrentText
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            ' Runs even after an exception, so the next opening starts from a clean state.
            m_Committed = False
            m_CurrentText = ""

        End Try
    End Sub

    Private Sub StringComboBox_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.SelectionChangeCommitted
        Try
            m_Committed = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try
    End Sub

    ''' <summary>
    ''' ("10","Ten") gives "10 - Ten", ("","Ten") gives "Ten", ("10",Nothing) gives "10", and two
    ''' empty inputs give "".
    ''' </summary>
    Private Function BuildDisplayString(ByVal Value As String, ByVal Description As String) As String
        Dim DisplayString As String = ""
        If (Value IsNot Nothing) AndAlso (Value.Length > 0) Then
            DisplayString = Value
        End If
        If (Description IsNot Nothing) AndAlso (Description.Length > 0) Then
            If DisplayString.Length = 0 Then
                DisplayString = Description
            Else
                DisplayString = DisplayString & " - " & Description
            End If
        End If
        Return DisplayString
    End Function

    Public Function AddItem(ByVal Value As String, ByVal Description As String) As Integer
        Dim idx As Integer = -1
        Try
            idx = AddItem(Value, Description, "")
            Return idx

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return idx

        End Try
    End Function

    Public Function AddItem(ByVal Value As String, ByVal Description As String, ByVal Tag As String) As Integer
        Dim idx As Integer = -1
        Try
            Dim DisplayString As String = BuildDisplayString(Value, Description)
            ' The item stores the built display string as its description. Items.Add returns the
            ' new index, and -1 is returned if anything throws.
            idx = Me.Items.Add(New ItemForList(Value, DisplayString, Tag))
            Return idx

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return idx

        End Try
    End Function

    Public Function GetItemValue() As String
        Dim FullDisplayText As String
        Dim RetVal As String = ""
        Dim ValueArray() As String = Nothing

        Try
            ' "10 - Ten" is split on the hyphen into "10 " and " Ten", and the trimmed first part
            ' "10" is returned. Blank text returns "".
            FullDisplayText = Trim(Me.Text)
            If (FullDisplayText.Length > 0) Then
                ValueArray = Split(FullDisplayText, SEPARATOR_CHAR)
                If ValueArray IsNot Nothing Then
                    If (ValueArray.Length > 0) Then
                        RetVal = Trim(CStr(ValueArray(0)))
                    End If
                End If
            End If
            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal

        End Try
    End Function

    Public Function SelectItemValue(ByVal Value As String) As Boolean
        Dim idx As Integer
        Dim RetVal As Boolean

        Try
            RetVal = False
            If Me.Items.Count > 0 Then
                For idx = 0 To Me.Items.Count - 1
                    ' Matching ignores case, and the first matching item wins.
                    If String.Compare(Value, CType(Me.Items(idx), ItemForList).ItemVal, True) = 0 Then
                        Me.SelectedIndex = idx
                        RetVal = True
                        Exit For
                    End If
                Next
            End If
            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal

        Finally
            ' When no item matched, including after an exception, the value is written straight
            ' into Text so it still shows.
            If RetVal = False Then
                Me.Text = Value
            End If
        End Try
    End Function

End Class
