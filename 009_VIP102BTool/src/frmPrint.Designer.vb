<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrint
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrint))
        Me.gbReports = New System.Windows.Forms.GroupBox()
        Me.cmdNone = New System.Windows.Forms.Button()
        Me.cmdAll = New System.Windows.Forms.Button()
        Me.chkAudioGroups = New System.Windows.Forms.CheckBox()
        Me.chkDialPlan = New System.Windows.Forms.CheckBox()
        Me.chkHardware = New System.Windows.Forms.CheckBox()
        Me.cmdPrint = New System.Windows.Forms.Button()
        Me.cmdPreview = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.PPD1 = New System.Windows.Forms.PrintPreviewDialog()
        Me.PSD1 = New System.Windows.Forms.PageSetupDialog()
        Me.cmdSetup = New System.Windows.Forms.Button()
        Me.txtDesc = New System.Windows.Forms.TextBox()
        Me.gbDesc = New System.Windows.Forms.GroupBox()
        Me.gbReports.SuspendLayout()
        Me.gbDesc.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbReports
        '
        Me.gbReports.Controls.Add(Me.cmdNone)
        Me.gbReports.Controls.Add(Me.cmdAll)
        Me.gbReports.Controls.Add(Me.chkAudioGroups)
        Me.gbReports.Controls.Add(Me.chkDialPlan)
        Me.gbReports.Controls.Add(Me.chkHardware)
        Me.gbReports.Location = New System.Drawing.Point(15, 93)
        Me.gbReports.Name = "gbReports"
        Me.gbReports.Size = New System.Drawing.Size(209, 180)
        Me.gbReports.TabIndex = 1
        Me.gbReports.TabStop = False
        Me.gbReports.Text = "Reports To Print"
        '
        'cmdNone
        '
        Me.cmdNone.Location = New System.Drawing.Point(110, 141)
        Me.cmdNone.Name = "cmdNone"
        Me.cmdNone.Size = New System.Drawing.Size(61, 23)
        Me.cmdNone.TabIndex = 4
        Me.cmdNone.Text = "&None"
        Me.cmdNone.UseVisualStyleBackColor = True
        '
        'cmdAll
        '
        Me.cmdAll.Location = New System.Drawing.Point(42, 141)
        Me.cmdAll.Name = "cmdAll"
        Me.cmdAll.Size = New System.Drawing.Size(61, 23)
        Me.cmdAll.TabIndex = 3
        Me.cmdAll.Text = "&All"
        Me.cmdAll.UseVisualStyleBackColor = True
        '
        'chkAudioGroups
        '
        Me.chkAudioGroups.AutoSize = True
        Me.chkAudioGroups.Location = New System.Drawing.Point(18, 102)
        Me.chkAudioGroups.Name = "chkAudioGroups"
        Me.chkAudioGroups.Size = New System.Drawing.Size(90, 17)
        Me.chkAudioGroups.TabIndex = 2
        Me.chkAudioGroups.Text = "Audio Groups"
        Me.chkAudioGroups.UseVisualStyleBackColor = True
        '
        'chkDialPlan
        '
        Me.chkDialPlan.AutoSize = True
        Me.chkDialPlan.Location = New System.Drawing.Point(18, 69)
        Me.chkDialPlan.Name = "chkDialPlan"
        Me.chkDialPlan.Size = New System.Drawing.Size(82, 17)
        Me.chkDialPlan.TabIndex = 1
        Me.chkDialPlan.Text = "Dialing Plan"
        Me.chkDialPlan.UseVisualStyleBackColor = True
        '
        'chkHardware
        '
        Me.chkHardware.AutoSize = True
        Me.chkHardware.Location = New System.Drawing.Point(18, 36)
        Me.chkHardware.Name = "chkHardware"
        Me.chkHardware.Size = New System.Drawing.Size(72, 17)
        Me.chkHardware.TabIndex = 0
        Me.chkHardware.Text = "Hardware"
        Me.chkHardware.UseVisualStyleBackColor = True
        '
        'cmdPrint
        '
        Me.cmdPrint.Location = New System.Drawing.Point(244, 114)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(104, 23)
        Me.cmdPrint.TabIndex = 2
        Me.cmdPrint.Text = "&Print"
        '
        'cmdPreview
        '
        Me.cmdPreview.Location = New System.Drawing.Point(244, 172)
        Me.cmdPreview.Name = "cmdPreview"
        Me.cmdPreview.Size = New System.Drawing.Size(104, 23)
        Me.cmdPreview.TabIndex = 4
        Me.cmdPreview.Text = "Pre&view"
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(244, 234)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(104, 23)
        Me.cmdClose.TabIndex = 5
        Me.cmdClose.Text = "&Close"
        '
        'PPD1
        '
        Me.PPD1.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PPD1.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PPD1.ClientSize = New System.Drawing.Size(400, 300)
        Me.PPD1.Enabled = True
        Me.PPD1.Icon = CType(resources.GetObject("PPD1.Icon"), System.Drawing.Icon)
        Me.PPD1.Name = "PPD1"
        Me.PPD1.Visible = False
        '
        'PSD1
        '
        Me.PSD1.MinMargins = New System.Drawing.Printing.Margins(25, 25, 25, 25)
        '
        'cmdSetup
        '
        Me.cmdSetup.Location = New System.Drawing.Point(244, 143)
        Me.cmdSetup.Name = "cmdSetup"
        Me.cmdSetup.Size = New System.Drawing.Size(104, 23)
        Me.cmdSetup.TabIndex = 3
        Me.cmdSetup.Text = "Page &Setup"
        '
        'txtDesc
        '
        Me.txtDesc.Location = New System.Drawing.Point(18, 24)
        Me.txtDesc.MaxLength = 50
        Me.txtDesc.Name = "txtDesc"
        Me.txtDesc.Size = New System.Drawing.Size(295, 20)
        Me.txtDesc.TabIndex = 0
        '
        'gbDesc
        '
        Me.gbDesc.Controls.Add(Me.txtDesc)
        Me.gbDesc.Location = New System.Drawing.Point(15, 16)
        Me.gbDesc.Name = "gbDesc"
        Me.gbDesc.Size = New System.Drawing.Size(333, 60)
        Me.gbDesc.TabIndex = 0
        Me.gbDesc.TabStop = False
        Me.gbDesc.Text = "Description to appear in header"
        '
        'frmPrint
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(362, 289)
        Me.Controls.Add(Me.gbDesc)
        Me.Controls.Add(Me.cmdSetup)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdPreview)
        Me.Controls.Add(Me.cmdPrint)
        Me.Controls.Add(Me.gbReports)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPrint"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Print Reports"
        Me.gbReports.ResumeLayout(False)
        Me.gbReports.PerformLayout()
        Me.gbDesc.ResumeLayout(False)
        Me.gbDesc.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbReports As System.Windows.Forms.GroupBox
    Friend WithEvents chkAudioGroups As System.Windows.Forms.CheckBox
    Friend WithEvents chkDialPlan As System.Windows.Forms.CheckBox
    Friend WithEvents chkHardware As System.Windows.Forms.CheckBox
    Friend WithEvents cmdPrint As System.Windows.Forms.Button
    Friend WithEvents cmdPreview As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents PPD1 As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents PSD1 As System.Windows.Forms.PageSetupDialog
    Friend WithEvents cmdSetup As System.Windows.Forms.Button
    Friend WithEvents cmdNone As System.Windows.Forms.Button
    Friend WithEvents cmdAll As System.Windows.Forms.Button
    Friend WithEvents txtDesc As System.Windows.Forms.TextBox
    Friend WithEvents gbDesc As System.Windows.Forms.GroupBox
End Class
