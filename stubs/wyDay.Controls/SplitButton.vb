' Stand-in for the third-party wyDay.Controls SplitButton (not served by any package registry):
' the members 009 uses, written for this project.

Imports System.Drawing
Imports System.Windows.Forms

Namespace wyDay.Controls

    ''' <summary>
    ''' A button whose right part shows a drop-down arrow. A click on the arrow part opens
    ''' SplitMenuStrip below the button; a click elsewhere is a normal button click.
    ''' </summary>
    Public Class SplitButton
        Inherits Button

        Private Const SPLIT_WIDTH As Integer = 18

        Private m_SplitMenuStrip As ContextMenuStrip = Nothing

        Public Property SplitMenuStrip As ContextMenuStrip
            Get
                Return m_SplitMenuStrip
            End Get
            Set(value As ContextMenuStrip)
                m_SplitMenuStrip = value
                Invalidate()
            End Set
        End Property

        Private ReadOnly Property ShowSplit As Boolean
            Get
                Return m_SplitMenuStrip IsNot Nothing
            End Get
        End Property

        Private Function SplitRectangle() As Rectangle
            Return New Rectangle(Width - SPLIT_WIDTH, 0, SPLIT_WIDTH, Height)
        End Function

        Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
            Dim PrefSize As Size = MyBase.GetPreferredSize(proposedSize)
            If ShowSplit Then PrefSize.Width += SPLIT_WIDTH
            Return PrefSize
        End Function

        Protected Overrides Sub OnMouseDown(mevent As MouseEventArgs)
            If ShowSplit AndAlso mevent.Button = MouseButtons.Left AndAlso SplitRectangle().Contains(mevent.Location) Then
                m_SplitMenuStrip.Show(Me, New Point(0, Height))
                Return
            End If
            MyBase.OnMouseDown(mevent)
        End Sub

        Protected Overrides Sub OnKeyDown(kevent As KeyEventArgs)
            If ShowSplit AndAlso kevent.KeyCode = Keys.Down Then
                m_SplitMenuStrip.Show(Me, New Point(0, Height))
                kevent.Handled = True
                Return
            End If
            MyBase.OnKeyDown(kevent)
        End Sub

        Protected Overrides Sub OnPaint(pevent As PaintEventArgs)
            MyBase.OnPaint(pevent)
            If Not ShowSplit Then Return

            Dim SplitRect As Rectangle = SplitRectangle()
            Dim ArrowColor As Color = If(Enabled, ForeColor, SystemColors.GrayText)

            ' Divider between the button face and the arrow part.
            Using DividerPen As New Pen(SystemColors.ControlDark)
                pevent.Graphics.DrawLine(DividerPen, SplitRect.Left, SplitRect.Top + 4, SplitRect.Left, SplitRect.Bottom - 5)
            End Using

            Dim Middle As New Point(SplitRect.Left + SplitRect.Width \ 2, SplitRect.Top + SplitRect.Height \ 2)
            Dim Arrow As Point() = {New Point(Middle.X - 3, Middle.Y - 1), New Point(Middle.X + 4, Middle.Y - 1), New Point(Middle.X, Middle.Y + 3)}
            Using ArrowBrush As New SolidBrush(ArrowColor)
                pevent.Graphics.FillPolygon(ArrowBrush, Arrow)
            End Using
        End Sub

    End Class

End Namespace
