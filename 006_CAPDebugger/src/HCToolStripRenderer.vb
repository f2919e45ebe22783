' HCToolStripRenderer - Handles high contrast button backgrounds

Friend Class HCToolStripRenderer
    Inherits System.Windows.Forms.ToolStripProfessionalRenderer

    ''' <summary>
    ''' Paints the item's own back colour over its content rectangle only when it differs from the
    ''' strip's colour; otherwise, or if the fill throws, the Finally block hands the work to the
    ''' base renderer.
    ''' </summary>
    Protected Overrides Sub OnRenderButtonBackground(ByVal e As System.Windows.Forms.ToolStripItemRenderEventArgs)

        ' Stays False unless the custom fill completed, so Finally can tell whether the base
        ' renderer still has to draw.
        Dim bRet As Boolean

        Try
            If e.Item.BackColor <> e.ToolStrip.BackColor Then
                ' Draw the background rectangle if needed
                ' otherwise Let base do it
                Using brushBackground As SolidBrush = New SolidBrush(e.Item.BackColor)
                    e.Graphics.FillRectangle(brushBackground, e.Item.ContentRectangle)
                    bRet = True
                End Using
            End If
        Catch ex As Exception
        Finally
            If Not bRet Then
                MyBase.OnRenderButtonBackground(e)
            End If
        End Try

    End Sub ' OnRenderButtonBackground

    Protected Overrides Sub OnRenderItemText(ByVal e As System.Windows.Forms.ToolStripItemTextRenderEventArgs)

        Dim bRet As Boolean

        Try
            ' Text whose colour differs from the strip's fore colour is drawn directly with
            ' TextRenderer; a matching colour or a failed draw falls through to the base renderer
            ' in Finally.
            If e.TextColor <> e.ToolStrip.ForeColor Then
                System.Windows.Forms.TextRenderer.DrawText(e.Graphics, e.Text, e.TextFont, e.TextRectangle, e.TextColor, e.TextFormat)
                bRet = True
            End If
        Catch ex As Exception
        Finally
            If Not bRet Then
                MyBase.OnRenderItemText(e)
            End If
        End Try

    End Sub ' OnRenderItemText

End Class
