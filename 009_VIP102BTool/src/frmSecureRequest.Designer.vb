<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSecureRequest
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSecureRequest))
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.chName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chMac = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chAddr = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.cmdContinue = New System.Windows.Forms.Button()
        Me.cmdSecure = New System.Windows.Forms.Button()
        Me.cmdStandard = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.cmdCustom = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lv1
        '
        Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, Me.chMac, Me.chAddr, Me.chType})
        Me.lv1.FullRowSelect = True
        Me.lv1.HideSelection = False
        Me.lv1.Location = New System.Drawing.Point(12, 85)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(621, 328)
        Me.lv1.TabIndex = 0
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'chName
        '
        Me.chName.Text = "Name"
        Me.chName.Width = 181
        '
        'chMac
        '
        Me.chMac.Text = "MAC Address"
        Me.chMac.Width = 132
        '
        'chAddr
        '
        Me.chAddr.Text = "IP Address"
        Me.chAddr.Width = 121
        '
        'chType
        '
        Me.chType.Text = "Type"
        Me.chType.Width = 182
        '
        'lblMessage
        '
        Me.lblMessage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMessage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(66, 14)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(513, 57)
        Me.lblMessage.TabIndex = 6
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdContinue
        '
        Me.cmdContinue.Location = New System.Drawing.Point(451, 422)
        Me.cmdContinue.Name = "cmdContinue"
        Me.cmdContinue.Size = New System.Drawing.Size(88, 30)
        Me.cmdContinue.TabIndex = 4
        Me.cmdContinue.Text = "Continue"
        '
        'cmdSecure
        '
        Me.cmdSecure.Image = My.Resources.LockClosedSmall
        Me.cmdSecure.Location = New System.Drawing.Point(12, 422)
        Me.cmdSecure.Name = "cmdSecure"
        Me.cmdSecure.Size = New System.Drawing.Size(135, 30)
        Me.cmdSecure.TabIndex = 1
        Me.cmdSecure.Text = "Remain Secure"
        Me.cmdSecure.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdSecure.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdStandard
        '
        Me.cmdStandard.Image = My.Resources.ErrorInfoSmall
        Me.cmdStandard.Location = New System.Drawing.Point(153, 422)
        Me.cmdStandard.Name = "cmdStandard"
        Me.cmdStandard.Size = New System.Drawing.Size(135, 30)
        Me.cmdStandard.TabIndex = 2
        Me.cmdStandard.Text = "Use Standard"
        Me.cmdStandard.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdStandard.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(545, 422)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(88, 30)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 18)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 6
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(585, 18)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.TabIndex = 7
        Me.PictureBox2.TabStop = False
        '
        'cmdCustom
        '
        Me.cmdCustom.Image = My.Resources.CheckBoxSmall
        Me.cmdCustom.Location = New System.Drawing.Point(294, 422)
        Me.cmdCustom.Name = "cmdCustom"
        Me.cmdCustom.Size = New System.Drawing.Size(102, 30)
        Me.cmdCustom.TabIndex = 3
        Me.cmdCustom.Text = "Customize"
        Me.cmdCustom.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdCustom.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        '
        'frmSecureRequest
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(645, 461)
        Me.Controls.Add(Me.cmdCustom)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdStandard)
        Me.Controls.Add(Me.cmdSecure)
        Me.Controls.Add(Me.cmdContinue)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.lv1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSecureRequest"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Secure Communications Failed"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lv1 As System.Windows.Forms.ListView
    Friend WithEvents chName As System.Windows.Forms.ColumnHeader
    Friend WithEvents chMac As System.Windows.Forms.ColumnHeader
    Friend WithEvents chAddr As System.Windows.Forms.ColumnHeader
    Friend WithEvents chType As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cmdContinue As System.Windows.Forms.Button
    Friend WithEvents cmdSecure As System.Windows.Forms.Button
    Friend WithEvents cmdStandard As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents cmdCustom As System.Windows.Forms.Button
End Class
