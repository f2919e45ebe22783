''' <summary>
''' Borderless window for displaying StepListControl items
''' </summary>
Friend Class frmListItems

    Const MIN_ITEM_HEIGHT As Integer = 20           ' Minimum item height in pixels
    Const MAX_ITEM_HEIGHT As Integer = 100          ' Maximum item height in pixels
    Private m_FormTop As Integer = 0                ' Form top
    Private m_FormLeft As Integer = 0               ' Form left
    Private m_FormWidth As Integer = 386            ' Form width
    Private m_ItemHeight As Integer = 32            ' Default item height
    Private m_ScaleHeight As Integer = 0            ' Low DPI scaling fix 0 = not set
    Private m_ScaleFactor As Single = 0             ' First height scaling factor, 0 = not set
    Private m_ItemFonts As New List(Of Font)        ' Fonts created by BuildForm
    Private m_CurrentItem As Integer = -1           ' Current list item highlighted with green
    Private m_ItemStrings As List(Of String) = Nothing ' List of the strings to be displayed
    Private ReadOnly TEXT_COLOR As Color = Color.Black  ' Item text color
    Private ReadOnly CURRENT_COLOR As Color = Color.LightGreen  ' Current item color
    Private ReadOnly NORMAL_COLOR As Color = Color.LightYellow  ' Normal item color

    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Low DPI problem fix
    ''' </summary>
    ''' <param name="factor"></param>
    ''' <param name="specified"></param>
    Protected Overrides Sub ScaleControl(factor As System.Drawing.SizeF, specified As System.Windows.Forms.BoundsSpecified)
        Try
            Call MyBase.ScaleControl(factor, specified)
            ' Only the first scaling factor is kept. BuildForm applies it to ItemHeight at build
            ' time. For example, a height factor of 1.5 with the default 32 gives 48.
            If m_ScaleFactor = 0 Then
                m_ScaleFactor = factor.Height
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Build the list items and place the form.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub frmListItems_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Load runs only before the first display, so the list, current item and height must
            ' be set before the form is first shown.
            Call BuildForm()
            ' Runs after BuildForm, which also sets the width, so the final position and width
            ' come from here.
            Call SetFormLocation()             ' Set the form location
            '
            ' Implement a single Click event to get rid of form.
            '
            AddHandler Me.Click, AddressOf HandleItemClick
            AddHandler TLP1.Click, AddressOf HandleItemClick
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Remove control added event handlers
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub frmListItems_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            ' Removes and disposes the labels and fonts added in BuildForm.
            Dim itemControls(TLP1.Controls.Count - 1) As Control
            TLP1.Controls.CopyTo(itemControls, 0)
            TLP1.Controls.Clear()
            For Each ctl As Control In itemControls
                ctl.Dispose()
            Next
            For Each itemFont As Font In m_ItemFonts
                itemFont.Dispose()
            Next
            m_ItemFonts.Clear()
            RemoveHandler Me.Click, AddressOf HandleItemClick
            RemoveHandler TLP1.Click, AddressOf HandleItemClick
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    '''  The List index of current item is highlighted
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Public Property CurrentItem() As Integer
        Get
            Return Me.m_CurrentItem
        End Get
        Set(ByVal value As Integer)
            ' Read only by BuildForm, so a change after the form is first shown is not displayed.
            Me.m_CurrentItem = value
        End Set
    End Property
    ''' <summary>
    ''' Height of the list items that are displayed in form window
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Public Property ItemHeight() As Integer
        Get
            Return Me.m_ItemHeight
        End Get
        Set(ByVal value As Integer)
            ' Values outside 20 to 100 are ignored and the old height is kept.
            If value >= MIN_ITEM_HEIGHT And value <= MAX_ITEM_HEIGHT Then
                Me.m_ItemHeight = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' List of strings to be displayed
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Public Property ItemStrings() As List(Of String)
        Get
            Return Me.m_ItemStrings
        End Get
        Set(ByVal value As List(Of String))
            Me.m_ItemStrings = value
        End Set
    End Property
    ''' <summary>
    ''' Top value for displayed form
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Public Property FormTop() As Integer
        Get
            Return Me.m_FormTop
        End Get
        Set(ByVal value As Integer)
            Me.m_FormTop = value
        End Set
    End Property
    ''' <summary>
    ''' Left value for displayed form
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Public Property FormLeft() As Integer
        Get
            Return Me.m_FormLeft
        End Get
        Set(ByVal value As Integer)
            Me.m_FormLeft = value
        End Set
    End Property
    ''' <summary>
    ''' Width of the displayed form
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    Public Property FormWidth() As Integer
        Get
            Return Me.m_FormWidth
        End Get
        Set(ByVal value As Integer)
            ' Negative widths are ignored, while zero is accepted.
            If value >= 0 Then
                m_FormWidth = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Build window forms with control items and table items
    ''' </summary>
    Private Sub BuildForm()
        Try
            Me.SuspendLayout()
            TLP1.SuspendLayout()
            '
            ' Can't set cell property, do it here.
            '
            TLP1.BackColor = NORMAL_COLOR
            TLP1.ForeColor = TEXT_COLOR
            ' With Nothing or an empty list no rows are built, and the form keeps its designer
            ' size.
            If m_ItemStrings IsNot Nothing Then
                Dim numItems As Integer = m_ItemStrings.Count
                If numItems > 0 Then
                    ' The scaled height follows ItemHeight at build time.
                    If m_ScaleFactor > 0 Then
                        m_ScaleHeight = CInt(m_ItemHeight * m_ScaleFactor)
                    End If
                    Dim theHeight As Integer = If(m_ScaleHeight > 0, m_ScaleHeight, m_ItemHeight)
                    ' Each single cell border adds one pixel, and n rows have n + 1 border lines.
                    ' For example, 3 items of 32 give 96 + 3 + 1 = 100.
                    Dim formHeight As Integer = (numItems * theHeight) + numItems + 1
                    ' Info details show extra vertical line
                    Me.Height = formHeight
                    Me.Width = FormWidth
                    ' Replaces the designer's single 100% row with one fixed-height row per item.
                    TLP1.RowCount = numItems
                    TLP1.RowStyles.Clear()
                    For i As Integer = 1 To numItems
                        TLP1.RowStyles.Add(New RowStyle(SizeType.Absolute, theHeight))
                    Next
                    ' One set of fonts is shared by every label in this build.
                    Dim lblStepNumFont As New Font("Arial", 9.75F, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
                    Dim lblStepMsgFont As New Font("Arial", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                    Dim lblStepMsgFontBold As New Font("Arial", 8.25F, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
                    m_ItemFonts.Add(lblStepNumFont)
                    m_ItemFonts.Add(lblStepMsgFont)
                    m_ItemFonts.Add(lblStepMsgFontBold)
                    For i As Integer = 0 To numItems - 1
                        Dim lblStepNum As New Label
                        lblStepNum.Name = "lblStepNum" & i
                        lblStepNum.Text = CStr(i + 1)
                        lblStepNum.Margin = New Padding(0)
                        lblStepNum.AutoSize = False
                        lblStepNum.Dock = DockStyle.Fill
                        ' Indices start at 0, so the default of -1 or any out-of-range value
                        ' highlights no row.
                        If i = m_CurrentItem Then
                            lblStepNum.BackColor = CURRENT_COLOR
                        End If
                        lblStepNum.Font = lblStepNumFont
                        lblStepNum.TextAlign = ContentAlignment.MiddleCenter
                        ' The labels fill their cells and take the clicks, so each one needs its
                        ' own handler to hide the form.
                        AddHandler lblStepNum.Click, AddressOf Me.HandleItemClick
                        TLP1.Controls.Add(lblStepNum, 0, i)

                        Dim lblStepMsg As New Label
                        lblStepMsg.Name = "lblStepMsg" & i
                        lblStepMsg.Text = m_ItemStrings.Item(i)
                        lblStepMsg.Margin = New Padding(0)
                        lblStepMsg.AutoSize = False
                        lblStepMsg.Dock = DockStyle.Fill
                        If i = m_CurrentItem Then
                            lblStepMsg.BackColor = CURRENT_COLOR
                            lblStepMsg.Font = lblStepMsgFontBold
                        Else
                            lblStepMsg.Font = lblStepMsgFont
                        End If
                        lblStepMsg.TextAlign = ContentAlignment.MiddleCenter
                        AddHandler lblStepMsg.Click, AddressOf Me.HandleItemClick
                        TLP1.Controls.Add(lblStepMsg, 1, i)
                    Next
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Runs even if building fails, so every SuspendLayout call is matched.
            TLP1.ResumeLayout()
            Me.ResumeLayout()
        End Try
    End Sub
    ''' <summary>
    ''' Allows user to hide list of items
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub frmListItems_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try
            If e.KeyCode = Keys.Escape Then
                ' The form is hidden, not closed, so it stays loaded and FormClosed does not run.
                Me.Hide()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Hides the list of items when the form or an item is clicked.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub HandleItemClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.Hide()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Left, top and width values for setting form location
    ''' </summary>
    Public Sub SetFormLocation()
        ' Public so a shown form can be moved again without being rebuilt.
        Try
            Me.Width = FormWidth
            Me.Left = FormLeft
            Me.Top = FormTop
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
