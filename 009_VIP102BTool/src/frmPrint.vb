' Lets the user choose which report sections to produce and enter a header description, then
' preview, set up pages for, or print them. Each output button first calls InitReportDocumnet.
' That function creates a single report document in m_PrintDoc on first use and rebuilds its
' section list from the check boxes. Because of this, preview, page setup and print all share one
' document and its page settings while the form is open. The two m_Allow flags are read once at
' load and gate both the check boxes and the sections that may be added. The header text is kept
' in the registry so the next opening restores it.
Imports System.Drawing.Printing
Imports System.Windows.Forms

Friend Class frmPrint

    ''' <summary>
    ''' Set only at load. While False, the dial plan box is disabled and cannot be checked by the
    ''' All button, and InitReportDocumnet skips that section.
    ''' </summary>
    Private m_AllowDialPlan As Boolean
    Private m_AllowGroups As Boolean

    Private Sub frmPrint_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.BoxGray

            ' Runs before either flag is assigned, so all three boxes start unchecked whatever is
            ' available.
            SetCheckStates(False)
            m_AllowDialPlan = dbAccess.Channels_AnyPresent
            chkDialPlan.Enabled = m_AllowDialPlan
            m_AllowGroups = dbAccess.Groups_GetNumAudio > 0
            chkAudioGroups.Enabled = m_AllowGroups
            ' Restores the header stored by the last successful InitReportDocumnet call, with an
            ' empty default passed in.
            txtDesc.Text = GetStringFromReg(REG_KEY_PRINT_HEAD, "")
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click
        Try
            SetCheckStates(True)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click
        Try
            SetCheckStates(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPreview.Click
        Try
            ' Checked before the document is built, so with no printers nothing is built and only
            ' an information message appears.
            If PrinterSettings.InstalledPrinters.Count = 0 Then
                MsgBox("A printer must be installed before the selected reports can be previewed.", MsgBoxStyle.Information, "Printer Required")
            ElseIf Not InitReportDocumnet() Then
                MsgBox("An error occurred and the selected reports cannot be previewed at this time.", MsgBoxStyle.Exclamation, "Error")
            Else

                ' Use most of the working area when resizing the preview window
                Dim lr As Rectangle = Screen.GetWorkingArea(Me)
                ' Integer division trims a quarter of the width and a tenth of the height. A
                ' 1920x1040 working area gives a 1440x936 window, which CenterScreen then centres.
                lr.Width -= lr.Width \ 4
                lr.Height -= lr.Height \ 10

                PPD1.Document = m_PrintDoc
                PPD1.DesktopBounds = lr
                PPD1.StartPosition = FormStartPosition.CenterScreen
                PPD1.Icon = My.Resources.BoxGray
                ' Always opens on the first page, even when the same kept document was previewed
                ' before.
                PPD1.PrintPreviewControl.StartPage = 0
                PPD1.ShowDialog(Me)

            End If
        Catch ex As System.Drawing.Printing.InvalidPrinterException
            ' Invalid printer settings get the same message as a failed build, while any other
            ' exception is only traced.
            MsgBox("An error occurred and the selected reports cannot be previewed at this time.", MsgBoxStyle.Exclamation, "Error")
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        Try
            ' Rebuilds the sections from the boxes as they are now, so the printout matches the
            ' current selection rather than an earlier preview.
            If Not InitReportDocumnet() Then
                MsgBox("An error occurred and the selected reports cannot be printed at this time.", MsgBoxStyle.Exclamation, "Error")
            Else
                ' Made here, not with the form: Mono's PrintDialog throws when the printer it knew
                ' has gone, and then the form would not open at all.
                If PrintDialog1 Is Nothing Then PrintDialog1 = New PrintDialog With {.UseEXDialog = True}
                ' Mono's preview leaves its preview controller on the kept document, so a print
                ' after a preview would go there instead of to the printer.
                If m_PrintDoc.PrintController.IsPreview Then m_PrintDoc.PrintController = New StandardPrintController
                PrintDialog1.Document = m_PrintDoc
                PrintDialog1.AllowPrintToFile = False
                If PrintDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' The form closes only after a confirmed print. Cancelling leaves it open with
                    ' the document kept for another try.
                    m_PrintDoc.Print()
                    Me.Close()
                End If
            End If
        Catch ex As System.Drawing.Printing.InvalidPrinterException
            MsgBox("An error occurred and the selected reports cannot be printed at this time.", MsgBoxStyle.Exclamation, "Error")
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSetup.Click
        Try
            If PrinterSettings.InstalledPrinters.Count = 0 Then
                MsgBox("A printer must be installed before the page settings can be modified.", MsgBoxStyle.Information, "Printer Required")
            ElseIf Not InitReportDocumnet() Then
                MsgBox("An error occurred and the page settings cannot be modified at this time.", MsgBoxStyle.Exclamation, "Error")
            Else
                ' Settings chosen here stay on the kept document and carry over to later previews
                ' and prints.
                PSD1.Document = m_PrintDoc
                PSD1.ShowDialog()
            End If
        Catch ex As System.Drawing.Printing.InvalidPrinterException
            MsgBox("An error occurred and the page settings cannot be modified at this time.", MsgBoxStyle.Exclamation, "Error")
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Stops at the first failing step and skips the rest, leaving any sections already added in
    ''' place. The header is stored only when every step succeeded.
    ''' </summary>
    Private Function InitReportDocumnet() As Boolean
        Try
            Dim Result As Boolean = True
            ' Created once, so the 50 margins (hundredths of an inch, as PrintDocument measures
            ' them) are applied only here, and later page setup changes are not overwritten.
            If (m_PrintDoc Is Nothing) Then
                m_PrintDoc = New clsVIPReport
                m_PrintDoc.HideBadPasswd = PASS_TRACK.HideBadPasswd
                m_PrintDoc.DefaultPageSettings.Margins.Left = 50
                m_PrintDoc.DefaultPageSettings.Margins.Right = 50
                m_PrintDoc.DefaultPageSettings.Margins.Top = 50
                m_PrintDoc.DefaultPageSettings.Margins.Bottom = 50
            End If

            ' Remove all items and start from scratch
            If Result AndAlso Not m_PrintDoc.ClearReportTypes Then Result = False

            ' Add all of the items that are currently checked
            If Result AndAlso chkHardware.Checked Then
                If Not m_PrintDoc.AddReportType(clsVIPReport.ReportTypes.Hardware) Then Result = False
            End If
            If Result AndAlso m_AllowDialPlan AndAlso chkDialPlan.Checked Then
                If Not m_PrintDoc.AddReportType(clsVIPReport.ReportTypes.DialPlan) Then Result = False
            End If
            If Result AndAlso m_AllowGroups AndAlso chkAudioGroups.Checked Then
                If Not m_PrintDoc.AddReportType(clsVIPReport.ReportTypes.AudioGroupNames) Then Result = False
            End If

            ' Record the printer description
            If Result Then
                ' The trimmed text goes both to the page header and to the registry, so
                ' surrounding spaces are never restored at the next load.
                Dim header As String = Trim(txtDesc.Text)
                m_PrintDoc.PageHeaderDesc = header
                SaveStringToReg(REG_KEY_PRINT_HEAD, header)
            End If

            Return Result
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Sub SetCheckStates(ByVal NewState As Boolean)
        Try
            chkHardware.Checked = NewState
            ' Select-all ticks only sections allowed at load, so a disabled box is never left
            ' checked.
            chkDialPlan.Checked = If(NewState, m_AllowDialPlan, False)
            chkAudioGroups.Checked = If(NewState, m_AllowGroups, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by preview, page setup and print. It stays Nothing until the first InitReportDocumnet
    ''' call and is then reused for the life of the form.
    ''' </summary>
    Private WithEvents m_PrintDoc As clsVIPReport = Nothing

End Class
