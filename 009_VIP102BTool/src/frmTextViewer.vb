Imports System.ComponentModel

Friend Class frmTextViewer

    'Purpose: This form displays the input text string.

    'Input: Title - optional form caption text - otherwise a default value is used
    'Input: TextString - string to display
    'Input: TextFileName - the full file path and name of the file to be open and loaded
    'Input: DisplayIcon - optional form icon - otherwise a default value is used
    'Input: RemoveTabs - set to True to remove tab char from the text
    'Input: UseFixedFont - set to True to display the text in a monospace font (like courier new)
    'Input: UseMaxHeight - set to True to maximize the form height to full desktop (otherwise the dialog uses a compact window size)
    'Note: Priority goes to TextString > TextFileName
    'Return: none

#Region "Public Properties"
    Public Property Title As String = ""
    Public Property TextString As String = ""
    Public Property TextFileName As String = ""
    Public Property DisplayIcon As Drawing.Icon = Nothing
    Public Property RemoveTabs As Boolean = False
    Public Property UseFixedFont As Boolean = False
    Public Property UseMaxHeight As Boolean = False
#End Region

#Region "Private Variables"
    ''' <summary>
    ''' Shared, so the last size carries over to every later viewer for the life of the process.
    ''' Zero means no resize has been recorded yet, and the designer size is used.
    ''' </summary>
    Private Shared m_LastWidth As Integer
    Private Shared m_LastHeight As Integer
#End Region

#Region "Form Handlers"
    Private Sub frmTextViewer_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try

            ' A blank or whitespace-only Title uses the default caption.
            Me.Text = If(String.IsNullOrWhiteSpace(Title), "Text Viewer", Title)
            If (Me.DisplayIcon IsNot Nothing) Then
                Me.Icon = DisplayIcon
            Else
                Me.Icon = My.Resources.BoxGray
            End If

            Call AdjustSize()

            If (Me.UseFixedFont = True) Then
                Me.rtb1.Font = New System.Drawing.Font(System.Drawing.FontFamily.GenericMonospace, 9.0!, System.Drawing.FontStyle.Regular,
                                                       System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            End If

            Me.cms1.RenderMode = modVIPTool.GetRenderMode()
            Call LoadDisplayText()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try


    End Sub

#End Region


    Private Sub cms1_Opening(sender As Object, e As CancelEventArgs) Handles cms1.Opening

        Try

            Me.mnuSelectAll.Enabled = (Me.rtb1.Text.Length > 0)
            ' Copy is enabled only when there is a selection.
            Me.mnuCopy.Enabled = (Me.rtb1.SelectedText.Length > 0)

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

#Region "Menu Handlers"

    Private Sub mnuCopy_Click(sender As Object, e As EventArgs) Handles mnuCopy.Click

        Dim strData As String
        Dim blnHaveData As Boolean
        Dim doData As New DataObject

        Try

            'get the text from the RTF
            strData = Me.rtb1.SelectedRtf
            If (strData.Length > 0) Then
                'got something
                doData.SetData(DataFormats.Rtf, True, strData)
                blnHaveData = True
            End If

            'get the plain text
            strData = Me.rtb1.SelectedText
            'line feed in RTF is Chr(10) - needs to be Chr(13) & Chr(10) for notepad, etc.
            If (strData.Length > 0) Then
                'change LF to CR+LF manually
                strData = strData.Replace(vbLf, vbCrLf)
                'got something
                doData.SetData(DataFormats.Text, True, strData)
                blnHaveData = True
            End If

            ' With no selection the clipboard is left unchanged. Passing True keeps the data on
            ' the clipboard after the application exits.
            If (blnHaveData = True) Then
                'add to system clipboard
                Clipboard.SetDataObject(doData, True)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub mnuSelectAll_Click(sender As Object, e As EventArgs) Handles mnuSelectAll.Click

        Try

            Me.rtb1.SelectAll()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

#End Region

    Private Sub frmTextViewer_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd

        Try

            ' A full-height or maximized size is never recorded, so the next compact viewer does
            ' not open at that size.
            If (Me.UseMaxHeight = False AndAlso Me.WindowState = FormWindowState.Normal) Then
                'set the size
                m_LastWidth = Me.Width
                m_LastHeight = Me.Height
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

#Region "Private Procedures"

    Private Sub AdjustSize()

        'Adjust the size

        'Input: none
        'Return: none

        Try

            If (Me.UseMaxHeight = True) Then
                Dim scnLoc As Screen = Screen.FromControl(Me)

                ' Leaves a 10 pixel margin top and bottom. For example, a working area with top 0
                ' and height 1040 gives Top 10 and Height 1020. Width is unchanged.
                Me.Top = scnLoc.WorkingArea.Top + 10
                Me.Height = scnLoc.WorkingArea.Height - 20

            Else

                If (m_LastWidth > 0 And m_LastHeight > 0) Then
                    Me.Width = m_LastWidth
                    Me.Height = m_LastHeight

                    ' Re-center on the parent because the width and height were just changed.
                    Call Me.CenterToParent()
                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub LoadDisplayText()

        'Load the display text - Removes tabs (if requested)

        'Input: none
        'Return: none

        Dim strText As String = String.Empty

        Try

            ' TextString takes priority. A blank or whitespace-only TextString falls through to
            ' the file. A missing file leaves the text empty without an error.
            If (Not String.IsNullOrWhiteSpace(Me.TextString)) Then
                strText = Me.TextString
            ElseIf (Not String.IsNullOrWhiteSpace(Me.TextFileName) AndAlso IO.File.Exists(Me.TextFileName) = True) Then
                Using srFile As IO.StreamReader = IO.File.OpenText(Me.TextFileName)
                    strText = srFile.ReadToEnd()
                    srFile.Close()
                End Using
            End If

            ' Whitespace-only content is shown as empty, and tabs are only removed from real
            ' content.
            If (String.IsNullOrWhiteSpace(strText)) Then
                strText = String.Empty
            Else
                'got something
                If (Me.RemoveTabs = True) Then
                    'remove the tabs
                    strText = strText.Replace(ControlChars.Tab, String.Empty)
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' In Finally so the box is always assigned, even if reading the file throws.
            Me.rtb1.Text = strText
        End Try

    End Sub

#End Region

End Class
