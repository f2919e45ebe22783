<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddSampleDevices
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cmdAdd As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.gbSubnet = New System.Windows.Forms.GroupBox()
        Me.cmdIgnored = New System.Windows.Forms.Button()
        Me.cmdNew = New System.Windows.Forms.Button()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.lblGateway = New System.Windows.Forms.Label()
        Me.lblMask = New System.Windows.Forms.Label()
        Me.cboSubnet = New System.Windows.Forms.ComboBox()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.cmdContinue = New System.Windows.Forms.Button()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.dg1 = New System.Windows.Forms.DataGridView()
        Me.cboView = New System.Windows.Forms.ComboBox()
        Me.gbSubnet.SuspendLayout()
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(217, 409)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(75, 23)
        Me.cmdAdd.TabIndex = 3
        Me.cmdAdd.Text = "&Add"
        '
        'cmdClose
        '
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(305, 409)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.TabIndex = 6
        Me.cmdClose.Text = "&Close"
        '
        'gbSubnet
        '
        Me.gbSubnet.Controls.Add(Me.cmdIgnored)
        Me.gbSubnet.Controls.Add(Me.cmdNew)
        Me.gbSubnet.Controls.Add(Me.cmdEdit)
        Me.gbSubnet.Controls.Add(Me.lblGateway)
        Me.gbSubnet.Controls.Add(Me.lblMask)
        Me.gbSubnet.Controls.Add(Me.cboSubnet)
        Me.gbSubnet.Location = New System.Drawing.Point(13, 16)
        Me.gbSubnet.Name = "gbSubnet"
        Me.gbSubnet.Size = New System.Drawing.Size(568, 96)
        Me.gbSubnet.TabIndex = 1
        Me.gbSubnet.TabStop = False
        Me.gbSubnet.Text = "Subnet To Use For Added Devices"
        '
        'cmdIgnored
        '
        Me.cmdIgnored.Image = My.Resources.Resources.WarningSmall
        Me.cmdIgnored.Location = New System.Drawing.Point(322, 23)
        Me.cmdIgnored.Name = "cmdIgnored"
        Me.cmdIgnored.Size = New System.Drawing.Size(26, 26)
        Me.cmdIgnored.TabIndex = 3
        Me.cmdIgnored.Visible = False
        '
        'cmdNew
        '
        Me.cmdNew.Location = New System.Drawing.Point(86, 56)
        Me.cmdNew.Name = "cmdNew"
        Me.cmdNew.Size = New System.Drawing.Size(75, 23)
        Me.cmdNew.TabIndex = 1
        Me.cmdNew.Text = "Ne&w"
        '
        'cmdEdit
        '
        Me.cmdEdit.Location = New System.Drawing.Point(167, 56)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(75, 23)
        Me.cmdEdit.TabIndex = 2
        Me.cmdEdit.Text = "&Edit"
        '
        'lblGateway
        '
        Me.lblGateway.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblGateway.Location = New System.Drawing.Point(360, 56)
        Me.lblGateway.Name = "lblGateway"
        Me.lblGateway.Size = New System.Drawing.Size(192, 24)
        Me.lblGateway.TabIndex = 5
        Me.lblGateway.Text = "Gateway:"
        Me.lblGateway.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMask
        '
        Me.lblMask.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMask.Location = New System.Drawing.Point(360, 24)
        Me.lblMask.Name = "lblMask"
        Me.lblMask.Size = New System.Drawing.Size(192, 24)
        Me.lblMask.TabIndex = 4
        Me.lblMask.Text = "Mask:"
        Me.lblMask.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboSubnet
        '
        Me.cboSubnet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSubnet.Location = New System.Drawing.Point(24, 26)
        Me.cboSubnet.Name = "cboSubnet"
        Me.cboSubnet.Size = New System.Drawing.Size(292, 21)
        Me.cboSubnet.TabIndex = 0
        '
        'cmdStop
        '
        Me.cmdStop.Location = New System.Drawing.Point(217, 409)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(75, 23)
        Me.cmdStop.TabIndex = 4
        Me.cmdStop.Text = "&Stop"
        Me.cmdStop.Visible = False
        '
        'cmdContinue
        '
        Me.cmdContinue.Location = New System.Drawing.Point(217, 409)
        Me.cmdContinue.Name = "cmdContinue"
        Me.cmdContinue.Size = New System.Drawing.Size(75, 23)
        Me.cmdContinue.TabIndex = 5
        Me.cmdContinue.Text = "C&ontinue"
        Me.cmdContinue.Visible = False
        '
        'lblMsg
        '
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(13, 16)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Padding = New System.Windows.Forms.Padding(10)
        Me.lblMsg.Size = New System.Drawing.Size(568, 96)
        Me.lblMsg.TabIndex = 6
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'dg1
        '
        Me.dg1.Location = New System.Drawing.Point(14, 149)
        Me.dg1.Name = "dg1"
        Me.dg1.Size = New System.Drawing.Size(568, 245)
        Me.dg1.TabIndex = 0
        '
        'cboView
        '
        Me.cboView.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboView.FormattingEnabled = True
        Me.cboView.Location = New System.Drawing.Point(14, 120)
        Me.cboView.Name = "cboView"
        Me.cboView.Size = New System.Drawing.Size(202, 21)
        Me.cboView.TabIndex = 2
        '
        'frmAddSampleDevices
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(594, 444)
        Me.Controls.Add(Me.cboView)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.cmdStop)
        Me.Controls.Add(Me.cmdContinue)
        Me.Controls.Add(Me.gbSubnet)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.dg1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAddSampleDevices"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add Sample Devices"
        Me.gbSubnet.ResumeLayout(False)
        CType(Me.dg1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents gbSubnet As System.Windows.Forms.GroupBox
    Friend WithEvents cmdNew As System.Windows.Forms.Button
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents lblGateway As System.Windows.Forms.Label
    Friend WithEvents lblMask As System.Windows.Forms.Label
    Friend WithEvents cboSubnet As System.Windows.Forms.ComboBox
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents dg1 As System.Windows.Forms.DataGridView
    Friend WithEvents cboView As System.Windows.Forms.ComboBox
    Friend WithEvents cmdIgnored As System.Windows.Forms.Button
    Friend WithEvents cmdContinue As System.Windows.Forms.Button
End Class
