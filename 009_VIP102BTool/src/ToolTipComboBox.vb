Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Partial Friend Class ToolTipComboBox

    ''' <summary>
    ''' Places the selected item's tip this far below the box, so with Height 21 it shows at Y = 22.
    ''' </summary>
    Private Const BOTTOM_PAD As Integer = 1 'Used in MouseHover event

    <Description("Whether Tool Tips can be shown for each item in the Drop Down list"), DefaultValue(True)>
    Public Property AllowItemTips As Boolean = True

    <Description("Whether Tool Tips can be shown to summarize the selected item"), DefaultValue(True)>
    Public Property AllowMainTips As Boolean = True

    ''' <summary>
    ''' This is the master switch, checked in ShowItemToolTip. AllowItemTips covers list entries and
    ''' AllowMainTips covers hovering over the closed box.
    ''' </summary>
    <Description("Whether ANY Tool Tips can be shown"), DefaultValue(True)>
    Public Property AllowToolTips As Boolean = True

    ''' <summary>
    ''' With Nothing here, no tip is shown and hide calls are skipped.
    ''' </summary>
    <Description("The control used to actually show Tool Tips")>
    Public Property ToolTipControl As ToolTip

    ''' <summary>
    ''' ToString returns ItemDesc, and that is the text GetItemText draws for each entry.
    ''' </summary>
    Private Class ItemForList

        Public Sub New(Value As Integer, Description As String)
            Try
                _ItemVal = Value
                _ItemDesc = Description
                _ItemTip = String.Empty

            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            End Try
        End Sub

        Public Sub New(Value As Integer, Description As String, Tip As String)
            Try
                _ItemVal = Value
                _ItemDesc = Description
                _ItemTip = Tip

            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
            End Try
        End Sub

        Public Property ItemVal As Integer = 0
        Public Property ItemDesc As String = String.Empty
        Public Property ItemTip As String = String.Empty

        Public Overrides Function ToString() As String
            Return _ItemDesc
        End Function
    End Class

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DropDownStyle = ComboBoxStyle.DropDownList
        ' ShowItemToolTip refuses to show tips unless both of these settings are still in place.
        ' DrawItem, which shows the list tips, is only raised in an owner-draw mode.
        Me.DrawMode = DrawMode.OwnerDrawFixed

    End Sub

    Public Function AddItem(Value As Integer, Description As String) As Integer
        Dim iIndex As Integer = -1
        Try
            iIndex = AddItem(Value, Description, String.Empty)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        ' A failed add returns -1.
        Return iIndex
    End Function

    Public Function AddItem(Value As Integer, Description As String, Tip As String) As Integer
        Dim iIndex As Integer = -1
        Try
            iIndex = Items.Add(New ItemForList(Value, Description, Tip))

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return iIndex
    End Function

    ''' <summary>
    ''' Returns -1 when nothing is selected or the selection is not an ItemForList. An item whose
    ''' value is -1 returns the same thing.
    ''' </summary>
    Public Function GetItemValue() As Integer
        Dim iVal As Integer = -1
        Try
            If (SelectedItem IsNot Nothing) AndAlso (TypeOf (SelectedItem) Is ItemForList) Then
                iVal = CType(SelectedItem, ItemForList).ItemVal
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
        Return iVal
    End Function

    ''' <summary>
    ''' With duplicate values the first match is chosen. No match or an error clears the selection
    ''' and returns False. Setting SelectedIndex raises SelectedIndexChanged.
    ''' </summary>
    Public Function SelectItemValue(Value As Integer) As Boolean
        Dim bRes As Boolean
        Try
            If Items.Count > 0 Then
                For i As Integer = 0 To Items.Count - 1
                    If (TypeOf (Items(i)) Is ItemForList) AndAlso (CType(Items(i), ItemForList).ItemVal = Value) Then
                        SelectedIndex = i
                        bRes = True 'Rather than duplicating SelectedIndex = i, I set a flag here, to be checked below
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' Runs even after an exception, so a failed search never leaves an earlier item
            ' selected.
            If Not bRes Then
                SelectedIndex = -1
            End If
        End Try
        Return bRes
    End Function

    Private Sub ToolTipComboBox_DrawItem(sender As Object, e As DrawItemEventArgs) Handles Me.DrawItem

        Dim sItemText As String
        Try
            'The code below draws each item explicitly, to ensure we have the only access to the ToolTip Control
            'Via ToolTipComboBox.DropDownCalled Note 1. Basing the code off MSDN example:
            'http://msdn.microsoft.com/en-us/library/system.windows.forms.combobox.drawitem.aspx
            '2. May not be required with FormattingEnabled=False
            If e.Index >= 0 And e.Index < Items.Count Then

                ' Returns ItemDesc through ItemForList.ToString.
                sItemText = Me.GetItemText(Items(e.Index))
                e.DrawBackground()
                ' The brush is disposed after every item draw.
                Using brush As SolidBrush = New SolidBrush(e.ForeColor)
                    e.Graphics.DrawString(sItemText, e.Font, brush, e.Bounds)
                End Using

                'Per http://blogs.msdn.com/b/oldnewthing/archive/2006/09/25/769078.aspx,
                'DrawItemState.Selected is for List, not DropDownList.
                'BUT, DroppedDown=True this sub shouldn't get called from anything but by the DropDown List itself...
                'Which should always be when the mouse is NOT Hovering (Main Tips should be handled there).
                'The DrawItemState.Focus bit along with Selected should ensure it's only the item the mouse is over,
                'Or the CURRENTLY SELECTED ITEM if nothing else is under the mouse.
                'Therefore, I'm including DroppedDown and Selected in the condition, and will reuse them to
                'show the ToolTip here. Sadly, the nature of DroppedDowns and focus makes something like
                'SelectedIndexChanged pointless for firing this sub (fires only once because we are event-starved...
                'Hmmm, that gives me an idea... ;^D )

                '17 MARCH 2016: The Hover event is being hidden by the item text. Instead, we check for the mouse over the bounds
                'of all items (including selected) instead (Only happens if mouse NOT over the main text!).
                If AllowItemTips AndAlso DroppedDown AndAlso
            ((e.State And DrawItemState.Selected) = DrawItemState.Selected) AndAlso
           ((e.State And DrawItemState.Focus) = DrawItemState.Focus) Then

                    Dim r = New Rectangle(0, 0, Width, Height)
                    ' Cursor.Position is in screen coordinates, so the box's bounds are converted
                    ' before the test.
                    r = RectangleToScreen(r)

                    If AllowMainTips AndAlso r.Contains(Cursor.Position) Then
                        'r contains the Cursor, always false within the Dropdown list
                        HideToolTip()
                    Else
                        ' The tip is placed at the top-left of the box.
                        ShowItemToolTip(e.Index, 0, 0) 'Should offset it out of the way of the mouse?
                    End If
                End If
                e.DrawFocusRectangle()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub ToolTipComboBox_DropDown(sender As Object, e As EventArgs) Handles Me.DropDown
        Try
            ' Clears any selected-item tip before the list opens.
            HideToolTip()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ToolTipComboBox_DropDownClosed(sender As Object, e As EventArgs) Handles Me.DropDownClosed
        Try
            ' Clears any item tip left from the list once it closes.
            HideToolTip()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ToolTipComboBox_MouseHover(sender As Object, e As EventArgs) Handles MyBase.MouseHover
        Try
            ' Shows the selected item's tip only while the list is closed. With no selection any
            ' tip is hidden.
            If AllowMainTips AndAlso Not DroppedDown Then
                'Main Tips only should be visible when the dropdown is not showing
                Dim index As Integer = SelectedIndex
                If index >= 0 Then
                    ShowItemToolTip(index, 0, Height + BOTTOM_PAD)
                Else
                    HideToolTip()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ToolTipComboBox_MouseLeave(sender As Object, e As EventArgs) Handles MyBase.MouseLeave
        Try
            HideToolTip()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub HideToolTip()
        Try
            If ToolTipControl IsNot Nothing Then
                ' Hides only the tip shown for this control.
                ToolTipControl.Hide(Me)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' X and Y are relative to this control. A missing, empty or whitespace-only tip hides any tip
    ''' that is showing, rather than leaving it up.
    ''' </summary>
    Private Sub ShowItemToolTip(ItemIndex As Integer, X As Integer, Y As Integer)
        Dim sTip As String
        Dim bShow As Boolean

        Try
            sTip = String.Empty

            If AllowToolTips AndAlso (ToolTipControl IsNot Nothing) AndAlso
           (Me.DropDownStyle = ComboBoxStyle.DropDownList) AndAlso (Me.DrawMode = DrawMode.OwnerDrawFixed) AndAlso
           ((ItemIndex >= 0) And (ItemIndex < Items.Count)) AndAlso (TypeOf (Items(ItemIndex)) Is ItemForList) Then

                sTip = DirectCast(Items(ItemIndex), ItemForList).ItemTip

                If Not String.IsNullOrWhiteSpace(sTip) Then
                    bShow = True
                End If
            End If

            If bShow Then
                ' Tips are re-shown on each item redraw, so they appear at once without fading or
                ' animation.
                ToolTipControl.UseFading = False
                ToolTipControl.UseAnimation = False
                ToolTipControl.Show(sTip, Me, X, Y)
            Else
                HideToolTip() 'Ensure that if NO item, or item with no tip is selected, the tool tip isn't stuck.
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ' After an error the tip is hidden, so it cannot stay on screen.
            HideToolTip()
        End Try
    End Sub

End Class
