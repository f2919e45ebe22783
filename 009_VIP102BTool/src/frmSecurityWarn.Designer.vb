<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSecurityWarn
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSecurityWarn))
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.pbStop1 = New System.Windows.Forms.PictureBox()
        Me.pbStop2 = New System.Windows.Forms.PictureBox()
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.chDevice = New System.Windows.Forms.ColumnHeader()
        Me.chType = New System.Windows.Forms.ColumnHeader()
        Me.chSecureStamp = New System.Windows.Forms.ColumnHeader()
        Me.cmdOK = New System.Windows.Forms.Button()
        CType(Me.pbStop1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbStop2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblMsg
        '
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMsg.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(58, 18)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Padding = New System.Windows.Forms.Padding(5)
        Me.lblMsg.Size = New System.Drawing.Size(496, 82)
        Me.lblMsg.TabIndex = 2
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbStop1
        '
        Me.pbStop1.Image = CType(resources.GetObject("pbStop1.Image"), System.Drawing.Image)
        Me.pbStop1.Location = New System.Drawing.Point(18, 43)
        Me.pbStop1.Name = "pbStop1"
        Me.pbStop1.Size = New System.Drawing.Size(32, 32)
        Me.pbStop1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbStop1.TabIndex = 6
        Me.pbStop1.TabStop = False
        '
        'pbStop2
        '
        Me.pbStop2.Image = CType(resources.GetObject("pbStop2.Image"), System.Drawing.Image)
        Me.pbStop2.Location = New System.Drawing.Point(562, 43)
        Me.pbStop2.Name = "pbStop2"
        Me.pbStop2.Size = New System.Drawing.Size(32, 32)
        Me.pbStop2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbStop2.TabIndex = 7
        Me.pbStop2.TabStop = False
        '
        'lv1
        '
        Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chDevice, Me.chType, Me.chSecureStamp})
        Me.lv1.Location = New System.Drawing.Point(18, 114)
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(576, 254)
        Me.lv1.TabIndex = 0
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'chDevice
        '
        Me.chDevice.Text = "Device"
        Me.chDevice.Width = 196
        '
        'chType
        '
        Me.chType.Text = "Type"
        Me.chType.Width = 167
        '
        'chSecureStamp
        '
        Me.chSecureStamp.Text = "Security Applied"
        Me.chSecureStamp.Width = 209
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(269, 383)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'frmSecurityWarn
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(612, 418)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lv1)
        Me.Controls.Add(Me.pbStop2)
        Me.Controls.Add(Me.pbStop1)
        Me.Controls.Add(Me.lblMsg)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSecurityWarn"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Security Warning"
        CType(Me.pbStop1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbStop2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblMsg As Label
    Friend WithEvents pbStop1 As PictureBox
    Friend WithEvents pbStop2 As PictureBox
    Friend WithEvents lv1 As ListView
    Friend WithEvents chDevice As ColumnHeader
    Friend WithEvents chType As ColumnHeader
    Friend WithEvents chSecureStamp As ColumnHeader
    Friend WithEvents cmdOK As Button
End Class
