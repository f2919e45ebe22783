''' <summary>
''' Draws a tool strip button's background or an item's text itself only when the item's back color
''' or text color differs from the tool strip's own. It fills the content rectangle with a solid
''' brush or draws the text with TextRenderer. In every other case, and whenever that drawing
''' throws, the handled flag stays false and the Finally block falls back to the professional
''' renderer's default drawing.
''' </summary>
Friend Class HCToolStripRenderer
    Inherits System.Windows.Forms.ToolStripProfessionalRenderer

    Protected Overrides Sub OnRenderButtonBackground(e As System.Windows.Forms.ToolStripItemRenderEventArgs)
        Dim handled As Boolean
        Try
            If e.Item.BackColor <> e.ToolStrip.BackColor Then
                Using b As New SolidBrush(e.Item.BackColor)
                    e.Graphics.FillRectangle(b, e.Item.ContentRectangle)
                    handled = True
                End Using
            End If
        Catch ex As Exception
        Finally
            If Not handled Then
                MyBase.OnRenderButtonBackground(e)
            End If
        End Try
    End Sub

    Protected Overrides Sub OnRenderItemText(e As System.Windows.Forms.ToolStripItemTextRenderEventArgs)
        Dim handled As Boolean
        Try
            If e.TextColor <> e.ToolStrip.ForeColor Then
                TextRenderer.DrawText(e.Graphics, e.Text, e.TextFont, e.TextRectangle, e.TextColor, e.TextFormat)
                handled = True
            End If
        Catch ex As Exception
        Finally
            If Not handled Then
                MyBase.OnRenderItemText(e)
            End If
        End Try
    End Sub

End Class
