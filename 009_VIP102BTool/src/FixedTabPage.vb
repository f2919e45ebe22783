''' <summary>
''' Keeps the tab page's scroll position unchanged when a child control receives focus.
''' </summary>
Friend Class FixedTabPage
    Inherits System.Windows.Forms.TabPage

    Protected Overrides Function ScrollToControl(ByVal activeControl As System.Windows.Forms.Control) As System.Drawing.Point
        Return Me.DisplayRectangle.Location
    End Function
End Class
