<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVerifyData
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
        Me.dg1 = New System.Windows.Forms.DataGridView()
        Me.txtTool = New System.Windows.Forms.RichTextBox()
        Me.txtDevice = New System.Windows.Forms.RichTextBox()
        Me.lblTool = New System.Windows.Forms.Label()
        Me.lblDevice = New System.Windows.Forms.Label()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.lblReplaceMsg = New System.Windows.Forms.Label()
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dg1
        '
        Me.dg1.AllowUserToAddRows = False
        Me.dg1.AllowUserToDeleteRows = False
        Me.dg1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dg1.Location = New System.Drawing.Point(12, 94)
        Me.dg1.Name = "dg1"
        Me.dg1.Size = New System.Drawing.Size(622, 168)
        Me.dg1.TabIndex = 0
        '
        'txtTool
        '
        Me.txtTool.Location = New System.Drawing.Point(12, 294)
        Me.txtTool.Name = "txtTool"
        Me.txtTool.ReadOnly = True
        Me.txtTool.Size = New System.Drawing.Size(299, 176)
        Me.txtTool.TabIndex = 1
        Me.txtTool.Text = ""
        '
        'txtDevice
        '
        Me.txtDevice.Location = New System.Drawing.Point(329, 294)
        Me.txtDevice.Name = "txtDevice"
        Me.txtDevice.ReadOnly = True
        Me.txtDevice.Size = New System.Drawing.Size(305, 176)
        Me.txtDevice.TabIndex = 2
        Me.txtDevice.Text = ""
        '
        'lblTool
        '
        Me.lblTool.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTool.Location = New System.Drawing.Point(12, 267)
        Me.lblTool.Name = "lblTool"
        Me.lblTool.Size = New System.Drawing.Size(299, 23)
        Me.lblTool.TabIndex = 5
        Me.lblTool.Text = "Tool Settings:"
        Me.lblTool.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDevice
        '
        Me.lblDevice.Location = New System.Drawing.Point(329, 267)
        Me.lblDevice.Name = "lblDevice"
        Me.lblDevice.Size = New System.Drawing.Size(305, 23)
        Me.lblDevice.TabIndex = 6
        Me.lblDevice.Text = "VIP Device Settings:"
        Me.lblDevice.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(479, 481)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(560, 481)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lblMsg
        '
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(12, 17)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Padding = New System.Windows.Forms.Padding(20, 0, 20, 0)
        Me.lblMsg.Size = New System.Drawing.Size(622, 70)
        Me.lblMsg.TabIndex = 7
        Me.lblMsg.Text = "The settings stored in the following VIP devices are different from the tool set" & _
            "tings.  Please select which settings to use by clicking the desired cells or col" & _
            "umn headers."
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblReplaceMsg
        '
        Me.lblReplaceMsg.Location = New System.Drawing.Point(12, 477)
        Me.lblReplaceMsg.Name = "lblReplaceMsg"
        Me.lblReplaceMsg.Size = New System.Drawing.Size(457, 31)
        Me.lblReplaceMsg.TabIndex = 8
        Me.lblReplaceMsg.Text = "Note:  Devices with pending replacements cannot Use All Device Settings"
        Me.lblReplaceMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblReplaceMsg.Visible = False
        '
        'frmVerifyData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(647, 512)
        Me.Controls.Add(Me.lblReplaceMsg)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblDevice)
        Me.Controls.Add(Me.lblTool)
        Me.Controls.Add(Me.txtDevice)
        Me.Controls.Add(Me.txtTool)
        Me.Controls.Add(Me.dg1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmVerifyData"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Verify Settings"
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dg1 As System.Windows.Forms.DataGridView
    Friend WithEvents txtTool As System.Windows.Forms.RichTextBox
    Friend WithEvents txtDevice As System.Windows.Forms.RichTextBox
    Friend WithEvents lblTool As System.Windows.Forms.Label
    Friend WithEvents lblDevice As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents lblReplaceMsg As System.Windows.Forms.Label
End Class
