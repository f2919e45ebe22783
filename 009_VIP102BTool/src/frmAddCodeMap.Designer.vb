<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddCodeMap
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
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.GroupBoxMain = New System.Windows.Forms.GroupBox()
        Me.cboStyle = New System.Windows.Forms.ComboBox()
        Me.lblStyle = New System.Windows.Forms.Label()
        Me.PanelHybrid = New System.Windows.Forms.Panel()
        Me.lblHybridCode = New System.Windows.Forms.Label()
        Me.cboHybridDevice = New System.Windows.Forms.ComboBox()
        Me.lblHybridDevice = New System.Windows.Forms.Label()
        Me.cboHybridItem = New System.Windows.Forms.ComboBox()
        Me.lblHybridItem = New System.Windows.Forms.Label()
        Me.cboHybridCode = New System.Windows.Forms.ComboBox()
        Me.txtHybridCode = New System.Windows.Forms.TextBox()
        Me.PanelManual = New System.Windows.Forms.Panel()
        Me.txtManualItem = New System.Windows.Forms.TextBox()
        Me.txtManualCode = New System.Windows.Forms.TextBox()
        Me.lblManualItem = New System.Windows.Forms.Label()
        Me.lblManualCode = New System.Windows.Forms.Label()
        Me.PanelVirtual = New System.Windows.Forms.Panel()
        Me.lblVirtCode = New System.Windows.Forms.Label()
        Me.cboVirtDevice = New System.Windows.Forms.ComboBox()
        Me.lblVirtDevice = New System.Windows.Forms.Label()
        Me.cboVirtItem = New System.Windows.Forms.ComboBox()
        Me.lblVirtItem = New System.Windows.Forms.Label()
        Me.cboVirtCode = New System.Windows.Forms.ComboBox()
        Me.txtVirtItem = New System.Windows.Forms.TextBox()
        Me.txtVirtCode = New System.Windows.Forms.TextBox()
        Me.GroupBoxMain.SuspendLayout()
        Me.PanelHybrid.SuspendLayout()
        Me.PanelManual.SuspendLayout()
        Me.PanelVirtual.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(241, 200)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(160, 200)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        '
        'GroupBoxMain
        '
        Me.GroupBoxMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxMain.Controls.Add(Me.cboStyle)
        Me.GroupBoxMain.Controls.Add(Me.lblStyle)
        Me.GroupBoxMain.Controls.Add(Me.PanelVirtual)
        Me.GroupBoxMain.Controls.Add(Me.PanelManual)
        Me.GroupBoxMain.Controls.Add(Me.PanelHybrid)
        Me.GroupBoxMain.Location = New System.Drawing.Point(14, 12)
        Me.GroupBoxMain.Name = "GroupBoxMain"
        Me.GroupBoxMain.Size = New System.Drawing.Size(448, 178)
        Me.GroupBoxMain.TabIndex = 0
        Me.GroupBoxMain.TabStop = False
        '
        'cboStyle
        '
        Me.cboStyle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStyle.FormattingEnabled = True
        Me.cboStyle.Location = New System.Drawing.Point(123, 20)
        Me.cboStyle.Name = "cboStyle"
        Me.cboStyle.Size = New System.Drawing.Size(309, 21)
        Me.cboStyle.TabIndex = 0
        '
        'lblStyle
        '
        Me.lblStyle.Location = New System.Drawing.Point(17, 21)
        Me.lblStyle.Name = "lblStyle"
        Me.lblStyle.Size = New System.Drawing.Size(100, 20)
        Me.lblStyle.TabIndex = 1
        Me.lblStyle.Text = "Style:"
        Me.lblStyle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelHybrid
        '
        Me.PanelHybrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelHybrid.Controls.Add(Me.lblHybridCode)
        Me.PanelHybrid.Controls.Add(Me.cboHybridDevice)
        Me.PanelHybrid.Controls.Add(Me.lblHybridDevice)
        Me.PanelHybrid.Controls.Add(Me.cboHybridItem)
        Me.PanelHybrid.Controls.Add(Me.lblHybridItem)
        Me.PanelHybrid.Controls.Add(Me.cboHybridCode)
        Me.PanelHybrid.Controls.Add(Me.txtHybridCode)
        Me.PanelHybrid.Location = New System.Drawing.Point(6, 46)
        Me.PanelHybrid.Name = "PanelHybrid"
        Me.PanelHybrid.Size = New System.Drawing.Size(436, 126)
        Me.PanelHybrid.TabIndex = 3
        '
        'lblHybridCode
        '
        Me.lblHybridCode.Location = New System.Drawing.Point(11, 91)
        Me.lblHybridCode.Name = "lblHybridCode"
        Me.lblHybridCode.Size = New System.Drawing.Size(100, 20)
        Me.lblHybridCode.TabIndex = 6
        Me.lblHybridCode.Text = "Dial Code:"
        Me.lblHybridCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboHybridDevice
        '
        Me.cboHybridDevice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboHybridDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboHybridDevice.FormattingEnabled = True
        Me.cboHybridDevice.Location = New System.Drawing.Point(117, 15)
        Me.cboHybridDevice.Name = "cboHybridDevice"
        Me.cboHybridDevice.Size = New System.Drawing.Size(309, 21)
        Me.cboHybridDevice.TabIndex = 0
        '
        'lblHybridDevice
        '
        Me.lblHybridDevice.Location = New System.Drawing.Point(11, 15)
        Me.lblHybridDevice.Name = "lblHybridDevice"
        Me.lblHybridDevice.Size = New System.Drawing.Size(100, 20)
        Me.lblHybridDevice.TabIndex = 4
        Me.lblHybridDevice.Text = "Device:"
        Me.lblHybridDevice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboHybridItem
        '
        Me.cboHybridItem.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboHybridItem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboHybridItem.FormattingEnabled = True
        Me.cboHybridItem.Location = New System.Drawing.Point(117, 53)
        Me.cboHybridItem.Name = "cboHybridItem"
        Me.cboHybridItem.Size = New System.Drawing.Size(309, 21)
        Me.cboHybridItem.TabIndex = 1
        '
        'lblHybridItem
        '
        Me.lblHybridItem.Location = New System.Drawing.Point(11, 53)
        Me.lblHybridItem.Name = "lblHybridItem"
        Me.lblHybridItem.Size = New System.Drawing.Size(100, 20)
        Me.lblHybridItem.TabIndex = 5
        Me.lblHybridItem.Text = "Item:"
        Me.lblHybridItem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboHybridCode
        '
        Me.cboHybridCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboHybridCode.FormattingEnabled = True
        Me.cboHybridCode.Location = New System.Drawing.Point(117, 91)
        Me.cboHybridCode.Name = "cboHybridCode"
        Me.cboHybridCode.Size = New System.Drawing.Size(309, 21)
        Me.cboHybridCode.TabIndex = 2
        '
        'txtHybridCode
        '
        Me.txtHybridCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtHybridCode.Location = New System.Drawing.Point(117, 91)
        Me.txtHybridCode.Name = "txtHybridCode"
        Me.txtHybridCode.Size = New System.Drawing.Size(309, 20)
        Me.txtHybridCode.TabIndex = 3
        '
        'PanelManual
        '
        Me.PanelManual.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelManual.Controls.Add(Me.txtManualItem)
        Me.PanelManual.Controls.Add(Me.txtManualCode)
        Me.PanelManual.Controls.Add(Me.lblManualItem)
        Me.PanelManual.Controls.Add(Me.lblManualCode)
        Me.PanelManual.Location = New System.Drawing.Point(6, 46)
        Me.PanelManual.Name = "PanelManual"
        Me.PanelManual.Size = New System.Drawing.Size(436, 126)
        Me.PanelManual.TabIndex = 2
        '
        'txtManualItem
        '
        Me.txtManualItem.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtManualItem.Location = New System.Drawing.Point(117, 53)
        Me.txtManualItem.MaxLength = 1
        Me.txtManualItem.Name = "txtManualItem"
        Me.txtManualItem.Size = New System.Drawing.Size(309, 20)
        Me.txtManualItem.TabIndex = 1
        '
        'txtManualCode
        '
        Me.txtManualCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtManualCode.Location = New System.Drawing.Point(117, 15)
        Me.txtManualCode.MaxLength = 11
        Me.txtManualCode.Name = "txtManualCode"
        Me.txtManualCode.Size = New System.Drawing.Size(309, 20)
        Me.txtManualCode.TabIndex = 0
        '
        'lblManualItem
        '
        Me.lblManualItem.Location = New System.Drawing.Point(11, 53)
        Me.lblManualItem.Name = "lblManualItem"
        Me.lblManualItem.Size = New System.Drawing.Size(100, 20)
        Me.lblManualItem.TabIndex = 3
        Me.lblManualItem.Text = "Relay Number:"
        Me.lblManualItem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblManualCode
        '
        Me.lblManualCode.Location = New System.Drawing.Point(11, 15)
        Me.lblManualCode.Name = "lblManualCode"
        Me.lblManualCode.Size = New System.Drawing.Size(100, 20)
        Me.lblManualCode.TabIndex = 2
        Me.lblManualCode.Text = "Dial Code:"
        Me.lblManualCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelVirtual
        '
        Me.PanelVirtual.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelVirtual.Controls.Add(Me.lblVirtCode)
        Me.PanelVirtual.Controls.Add(Me.cboVirtDevice)
        Me.PanelVirtual.Controls.Add(Me.lblVirtDevice)
        Me.PanelVirtual.Controls.Add(Me.lblVirtItem)
        Me.PanelVirtual.Controls.Add(Me.cboVirtCode)
        Me.PanelVirtual.Controls.Add(Me.cboVirtItem)
        Me.PanelVirtual.Controls.Add(Me.txtVirtCode)
        Me.PanelVirtual.Controls.Add(Me.txtVirtItem)
        Me.PanelVirtual.Location = New System.Drawing.Point(6, 46)
        Me.PanelVirtual.Name = "PanelVirtual"
        Me.PanelVirtual.Size = New System.Drawing.Size(436, 126)
        Me.PanelVirtual.TabIndex = 4
        '
        'lblVirtCode
        '
        Me.lblVirtCode.Location = New System.Drawing.Point(11, 53)
        Me.lblVirtCode.Name = "lblVirtCode"
        Me.lblVirtCode.Size = New System.Drawing.Size(100, 20)
        Me.lblVirtCode.TabIndex = 6
        Me.lblVirtCode.Text = "Dial Code:"
        Me.lblVirtCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboVirtDevice
        '
        Me.cboVirtDevice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboVirtDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVirtDevice.FormattingEnabled = True
        Me.cboVirtDevice.Location = New System.Drawing.Point(117, 15)
        Me.cboVirtDevice.Name = "cboVirtDevice"
        Me.cboVirtDevice.Size = New System.Drawing.Size(309, 21)
        Me.cboVirtDevice.TabIndex = 0
        '
        'lblVirtDevice
        '
        Me.lblVirtDevice.Location = New System.Drawing.Point(11, 15)
        Me.lblVirtDevice.Name = "lblVirtDevice"
        Me.lblVirtDevice.Size = New System.Drawing.Size(100, 20)
        Me.lblVirtDevice.TabIndex = 5
        Me.lblVirtDevice.Text = "Device:"
        Me.lblVirtDevice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboVirtItem
        '
        Me.cboVirtItem.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboVirtItem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVirtItem.FormattingEnabled = True
        Me.cboVirtItem.Location = New System.Drawing.Point(117, 91)
        Me.cboVirtItem.Name = "cboVirtItem"
        Me.cboVirtItem.Size = New System.Drawing.Size(309, 21)
        Me.cboVirtItem.TabIndex = 3
        '
        'lblVirtItem
        '
        Me.lblVirtItem.Location = New System.Drawing.Point(11, 91)
        Me.lblVirtItem.Name = "lblVirtItem"
        Me.lblVirtItem.Size = New System.Drawing.Size(100, 20)
        Me.lblVirtItem.TabIndex = 7
        Me.lblVirtItem.Text = "Relay Number:"
        Me.lblVirtItem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboVirtCode
        '
        Me.cboVirtCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVirtCode.FormattingEnabled = True
        Me.cboVirtCode.Location = New System.Drawing.Point(117, 53)
        Me.cboVirtCode.Name = "cboVirtCode"
        Me.cboVirtCode.Size = New System.Drawing.Size(309, 21)
        Me.cboVirtCode.TabIndex = 1
        '
        'txtVirtItem
        '
        Me.txtVirtItem.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtVirtItem.Location = New System.Drawing.Point(117, 91)
        Me.txtVirtItem.Name = "txtVirtItem"
        Me.txtVirtItem.Size = New System.Drawing.Size(309, 20)
        Me.txtVirtItem.TabIndex = 4
        '
        'txtVirtCode
        '
        Me.txtVirtCode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtVirtCode.Location = New System.Drawing.Point(117, 53)
        Me.txtVirtCode.MaxLength = 11
        Me.txtVirtCode.Name = "txtVirtCode"
        Me.txtVirtCode.Size = New System.Drawing.Size(309, 20)
        Me.txtVirtCode.TabIndex = 2
        '
        'frmAddCodeMap
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(476, 235)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBoxMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAddCodeMap"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configure Item"
        Me.GroupBoxMain.ResumeLayout(False)
        Me.PanelHybrid.ResumeLayout(False)
        Me.PanelHybrid.PerformLayout()
        Me.PanelManual.ResumeLayout(False)
        Me.PanelManual.PerformLayout()
        Me.PanelVirtual.ResumeLayout(False)
        Me.PanelVirtual.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents GroupBoxMain As System.Windows.Forms.GroupBox
    Friend WithEvents cboStyle As System.Windows.Forms.ComboBox
    Friend WithEvents lblStyle As System.Windows.Forms.Label
    Friend WithEvents PanelManual As System.Windows.Forms.Panel
    Friend WithEvents txtManualItem As System.Windows.Forms.TextBox
    Friend WithEvents txtManualCode As System.Windows.Forms.TextBox
    Friend WithEvents lblManualItem As System.Windows.Forms.Label
    Friend WithEvents lblManualCode As System.Windows.Forms.Label
    Friend WithEvents PanelHybrid As System.Windows.Forms.Panel
    Friend WithEvents cboHybridCode As System.Windows.Forms.ComboBox
    Friend WithEvents lblHybridItem As System.Windows.Forms.Label
    Friend WithEvents lblHybridCode As System.Windows.Forms.Label
    Friend WithEvents cboHybridItem As System.Windows.Forms.ComboBox
    Friend WithEvents cboHybridDevice As System.Windows.Forms.ComboBox
    Friend WithEvents lblHybridDevice As System.Windows.Forms.Label
    Friend WithEvents txtHybridCode As System.Windows.Forms.TextBox
    Friend WithEvents PanelVirtual As System.Windows.Forms.Panel
    Friend WithEvents lblVirtCode As System.Windows.Forms.Label
    Friend WithEvents cboVirtDevice As System.Windows.Forms.ComboBox
    Friend WithEvents lblVirtDevice As System.Windows.Forms.Label
    Friend WithEvents lblVirtItem As System.Windows.Forms.Label
    Friend WithEvents cboVirtCode As System.Windows.Forms.ComboBox
    Friend WithEvents cboVirtItem As System.Windows.Forms.ComboBox
    Friend WithEvents txtVirtItem As System.Windows.Forms.TextBox
    Friend WithEvents txtVirtCode As System.Windows.Forms.TextBox
End Class
