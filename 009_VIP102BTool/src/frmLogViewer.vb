''' <summary>
''' Form that shows a log file's text in a rich text box, with a popup menu to select all or copy.
''' The caller sets Title and LogFileName before showing it; Load sizes the form, reads the file
''' once and sets the caption. A missing file leaves the box empty, and each handler writes errors
''' to the trace output rather than raising them.
''' </summary>
Friend Class frmLogViewer

    Public Property Title As String = ""
    Public Property LogFileName As String = ""

#Region "Init"

    Private Sub frmLogViewer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            Me.Icon = My.Resources.ExportSmall
            ' Stretches the form to the working area of its screen with 10 pixels spare at top and
            ' bottom, e.g. a working area from 0 to 1040 gives Top 10 and Height 1020.
            Call SetPosition()

            ' The result is ignored; a missing or unreadable file just leaves the box empty.
            Call LoadLogFile()

            ' An empty Title falls back to "Log File".
            Me.Text = CStr(IIf(Title.Length > 0, Title, "Log File"))

            cms1.RenderMode = modVIPTool.GetRenderMode

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub SetPosition()
        Try

            Dim scr As Screen = Screen.FromControl(Me)
            Me.Top = scr.WorkingArea.Top + 10
            Me.Height = scr.WorkingArea.Height - 20

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the file exists and was read in full. The normal path sets the reader
    ''' to Nothing, so Finally closes it only when an exception left it open.
    ''' </summary>
    Private Function LoadLogFile() As Boolean

        Dim rc As Boolean

        Dim stmR As IO.StreamReader = Nothing
        Try
            rc = False
            If IO.File.Exists(LogFileName) Then
                stmR = IO.File.OpenText(LogFileName)
                rtb1.Text = stmR.ReadToEnd
                rc = True
                'Close the file
                stmR.Close()
                stmR.Dispose()
                stmR = Nothing
            End If

            Return rc

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return rc
        Finally
            If stmR IsNot Nothing Then
                stmR.Close()
                stmR.Dispose()
                stmR = Nothing
            End If
        End Try

    End Function

#End Region

#Region "Popup Menu"

    Private Sub cms1_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cms1.Opening
        Try
            ' Both entries are re-evaluated each time the menu opens, so they match the current
            ' text and selection.
            mnuSelectAll.Enabled = CBool(IIf(rtb1.Text.Length > 0, True, False))
            mnuCopy.Enabled = CBool(IIf(rtb1.SelectedText.Length > 0, True, False))
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub mnuCopy_Click(sender As Object, e As EventArgs) Handles mnuCopy.Click

        Dim iDataO As New DataObject

        Try
            Dim bSaved As Boolean
            Dim s As String

            ' RTF and plain text go into one DataObject so the target can pick a format; line
            ' feeds become CRLF for plain text.
            s = rtb1.SelectedRtf
            If s.Length > 0 Then
                iDataO.SetData(DataFormats.Rtf, True, s)
                bSaved = True
            End If

            s = rtb1.SelectedText
            If s.Length > 0 Then
                s = s.Replace(vbLf, vbCrLf)
                iDataO.SetData(DataFormats.Text, True, s)
                bSaved = True
            End If

            If bSaved Then
                ' The True argument keeps the data on the clipboard after this application exits.
                Clipboard.SetDataObject(iDataO, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub mnuSelectAll_Click(sender As Object, e As EventArgs) Handles mnuSelectAll.Click
        Try
            rtb1.SelectAll()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

End Class
